/*
 * Works out how the elements of a row run along one side of a column: how many sit directly beside
 * the column, how far apart they are, and how many more reach past it to the row edge. Calculate
 * picks one of two layouts by comparing the column-to-edge gap with one tangential spacing T =
 * tangentialDistanceFactor * d. It fills the properties and InsertValues, which are row
 * coordinates measured from the column centre.
 */
using System;
using System.Collections.Generic;

namespace HdbZ.Arrangement
{
    internal class ElementsNextToColumnStrategy
    {
        double columnDimension;
        double d;
        double distanceEdgeElementToColumn;
        double tangentialDistanceFactor;
        double ringDistanceToColumn;

        /// <summary>
        /// 部品生成坐标参数
        /// </summary>
        public List<double> InsertValues { get; private set; } = new List<double>();

        public ElementsNextToColumnStrategy(double columnDimension, double d, double distanceEdgeElementToColumn, double tangentialDistanceFactor, double ringDistanceToColumn)
        {
            this.columnDimension = columnDimension;
            this.d = d;
            this.distanceEdgeElementToColumn = distanceEdgeElementToColumn;
            this.tangentialDistanceFactor = tangentialDistanceFactor;
            this.ringDistanceToColumn = ringDistanceToColumn;
        }

        #region 计算参数

        /// <summary>
        /// 贴着单侧Column的部品的间距, 0表示不存在贴着列的部品
        /// </summary>
        public double ElementSpacing_NextToColumn { get; private set; }

        /// <summary>
        /// 贴着单侧Column的部品与Column边界的距离, 0表示不存在贴着列的部品
        /// </summary>
        public double ElementDistance_ToColumEdge { get; private set; }

        /// <summary>
        /// 单侧Column处部品的个数, 0表示不存在贴着列的部品
        /// </summary>
        public int ElementCount_NextToColumn { get; private set; }

        /// <summary>
        /// 延伸边缘一侧部品的个数, 若通过设置使部品的排列开到另一侧，则包含另一侧的部品
        /// </summary>
        public int ElementCount_ToEdge { get; private set; }

        /// <summary>
        /// 延伸边缘一侧部品的间距
        /// </summary>
        public double ElementSpacing_ToEdge { get; private set; }

        #endregion

        #region 方法

        /// <summary>
        /// 部品布置逻辑，底行初始化使用
        /// </summary>
        public void Calculate()
        {
            // With a gap of at least T, elements sit beside the column and then continue to the
            // edge. Otherwise the row is spread evenly from r/√2 beyond the column's other side
            // out to the edge, and the next-to-column properties are left untouched.
            if (distanceEdgeElementToColumn >= tangentialDistanceFactor * d)
            {
                ElementsNextToColumn();

                ElementsToEdge();

                CreateInsertValues();
            }
            else
            {
                ElementsFormColumnToEdge();
            }

        }

        #endregion

        #region "计算"

        /// <summary>
        /// 靠着Column的元素的个数
        /// </summary>
        /// <returns></returns>
        private int ElementCount_Down(double columnDimension, double d)
        {
            return Math.Max(1, SellaVia.Math.MathPlus.RoundDown<int>(columnDimension / (tangentialDistanceFactor * d)));
        }

        private int ElementCount_Up(double columnDimension, double d)
        {
            return Math.Max(1, SellaVia.Math.MathPlus.RoundUp<int>(columnDimension / (tangentialDistanceFactor * d)));
        }

        private double ElementDistance(double columnDimension, double d, int elementCount)
        {
            // Spreads the count across the column width, capped at T; a single element gets 0. For
            // example, with width 300 and T 100, 3 elements give min(100, 150) = 100.
            return Math.Min(tangentialDistanceFactor * d, elementCount < 2 ? 0 : columnDimension / (elementCount - 1));
        }

        /// <summary>
        /// 计算靠近列的部品参数
        /// </summary>
        private void ElementsNextToColumn()
        {
            int countDown = ElementCount_Down(columnDimension, d);
            int countUp = ElementCount_Up(columnDimension, d);

            //数量减小时的切向距离
            var spacingDown = ElementDistance(columnDimension, d, countDown);
            var distanceToColumnEdge_Down = (columnDimension - spacingDown * (countDown - 1)) / 2;

            //数量增加时的切向距离
            var spacingUp = ElementDistance(columnDimension, d, countUp);
            var distanceToColumnEdge_Up = (columnDimension - spacingUp * (countUp - 1)) / 2;

            // st1 adds the diagonal ring offset r/√2 to the leftover margin of the lower count.
            var st1 = ringDistanceToColumn / Math.Sqrt(2) + distanceToColumnEdge_Down;

            // Since √2 - 1.5 is about -0.086, the limit sits a little below T; with r 100 and T
            // 100 it is about 95.6.
            var spacingLimit = Math.Sqrt(
                Math.Pow(ringDistanceToColumn, 2) * (Math.Sqrt(2) - 3.0 / 2)
                + Math.Pow(tangentialDistanceFactor * d, 2));

            //数量增加与减小, 至列的距离到是否超过第二行合适放置位置的距离两种方案的切向距离
            //当到列的距离小于等于第二行合适位置的距离，取当前数量和一侧的切向距离
            //当到列的距离大于第二行合适位置的距离，取增加数量和两侧的切向距离

            if (st1 / (tangentialDistanceFactor * d) < 1 && st1 < spacingLimit)
            {
                ElementSpacing_NextToColumn = spacingDown;
                ElementDistance_ToColumEdge = distanceToColumnEdge_Down;
                ElementCount_NextToColumn = countDown;
            }
            else
            {
                // Example with width 300, T 100 and r 100: st1 is 70.7 + 50 = 120.7, which is
                // above 95.6. The count therefore rises from 3 to 4, with spacing 100 and margin
                // 0, so the end elements sit flush with both column edges.
                if (st1 > spacingLimit)
                {
                    countUp++;
                    spacingUp = ElementDistance(columnDimension, d, countUp);
                    distanceToColumnEdge_Up = (columnDimension - spacingUp * (countUp - 1)) / 2;
                }

                ElementSpacing_NextToColumn = spacingUp; ;
                ElementDistance_ToColumEdge = distanceToColumnEdge_Up;
                ElementCount_NextToColumn = countUp;
            }
        }

        /// <summary>
        /// 计算延伸边缘的部品参数
        /// </summary>
        private void ElementsToEdge()
        {
            // The run to the edge starts at the last column element, so its margin to the column
            // edge is added back. For example, a gap of 250 plus a margin of 50 gives 300, which
            // at T 100 makes 3 intervals of 100.
            var distanceToRowEdge = distanceEdgeElementToColumn + ElementDistance_ToColumEdge;
            ElementCount_ToEdge = SellaVia.Math.MathPlus.RoundUp<int>(distanceToRowEdge / (tangentialDistanceFactor * d));

            ElementSpacing_ToEdge = distanceToRowEdge / ElementCount_ToEdge;
        }

        /// <summary>
        /// 部品生成坐标参数
        /// </summary>
        private void CreateInsertValues()
        {
            InsertValues.Clear();

            // Starts at the first column element. Width 300, margin 50, 3 column elements and 3
            // edge intervals of 100 give -100, 0, 100, 200, 300. Each loop adds count - 1 values,
            // so 400 at the row edge is not included.
            double insertValue = -columnDimension / 2 + ElementDistance_ToColumEdge;

            InsertValues.Add(insertValue);

            for (int i = 1; i < ElementCount_NextToColumn; i++)
            {
                insertValue += ElementSpacing_NextToColumn;
                InsertValues.Add(insertValue);
            }

            for (int i = 1; i < ElementCount_ToEdge; i++)
            {
                insertValue += ElementSpacing_ToEdge;
                InsertValues.Add(insertValue);
            }
        }

        /// <summary>
        /// 最后一行(靠近Column)的部品位置参数，当最后一行没有贴着Column的元素时调用
        /// </summary>
        private void ElementsFormColumnToEdge()
        {
            // The span runs from r/√2 beyond one column side, across the column, to the edge.
            var distanceToRowEdge = distanceEdgeElementToColumn + columnDimension + ringDistanceToColumn / Math.Sqrt(2);
            ElementCount_ToEdge = SellaVia.Math.MathPlus.RoundUp<int>(distanceToRowEdge / (tangentialDistanceFactor * d));

            ElementSpacing_ToEdge = distanceToRowEdge / ElementCount_ToEdge;

            var spacingLimit = Math.Sqrt(Math.Pow(ringDistanceToColumn, 2) * (Math.Sqrt(2) - 3.0 / 2)
                + Math.Pow(tangentialDistanceFactor * d, 2));

            if (ElementSpacing_ToEdge > spacingLimit)
            {
                ElementCount_ToEdge++;
                ElementSpacing_ToEdge = distanceToRowEdge / ElementCount_ToEdge;
            }

            InsertValues.Clear();
            // Example with width 300, gap 50, r 100 and T 100: the span is about 420.7. With a
            // count of 5 the spacing is about 84.1, below 95.6, and the values are about -136.6,
            // -52.4, 31.7 and 115.9; neither end point is included.
            double insertValue = -columnDimension / 2 - ringDistanceToColumn / Math.Sqrt(2);

            for (int i = 0; i < ElementCount_ToEdge - 1; i++)
            {
                insertValue += ElementSpacing_ToEdge;
                InsertValues.Add(insertValue);
            }
        }

        #endregion
    }
}
