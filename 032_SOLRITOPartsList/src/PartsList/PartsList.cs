/*
 * Builds a parts list from a set of positions. The constructor walks each position and gathers its
 * rail elements, lattice girders, HDB-Z positions and steel shear head into single-position rows,
 * then merges rows that share a description into summed rows. Rows for one position are first
 * collected in a scratch list, where a repeated description raises a count instead of adding a
 * row, and are copied to the main list once that position is done. Row numbers run on across
 * positions, and each sum row's total is the sum of every matching row's per-position count times
 * its position's count.
 */
using SOLRITO.Contracts;
using SOLRITO.Project;
using Pririra.Contracts;
using SellaVia.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using SOLRITO.PartsList.Properties;
using Microsoft.Win32;

namespace SOLRITO.PartsList.PartsList
{
    class PartsList : IPartsLists
    {
        List<IPosition> positionList;
        List<IPartsListSinglePositions> partsListSinglePositionsList = new List<IPartsListSinglePositions>();
        List<IPartsListSumOfPositions> partsListSumOfPositionsList = new List<IPartsListSumOfPositions>();
        /// <summary>
        /// Scratch rows for the position AddPosition is working on. It is cleared at the start and
        /// copied into partsListSinglePositionsList at the end, so descriptions merge here only
        /// within one position.
        /// </summary>
        List<IPartsListSinglePositions> currentPositionPartsListSinglePositions = new List<IPartsListSinglePositions>();

        public PartsList(List<IPosition> positions)
        {
            this.positionList = positions;
            
            // All rows and sums are built here, so both properties are filled as soon as the
            // object exists.
            this.CreateElementList();
           
        }

        private void CreateElementList()
        {
            // The foreach casts each entry to HDBPosition, so every item in the list must be one
            // or the cast throws.
            foreach (HDBPosition pos in this.positionList)
            {
                var railList = pos.RailList;

                var position = this.GetPostionName(pos);
                this.AddPosition(position, pos);

            }
            this.CreateSumOfPositions();
            
        }
        /// <summary>
        /// A position with no parent, or whose parent has empty Text, is named by its own Text
        /// alone; otherwise the parent chain is put in front. Example: parents Floor1 &gt; Stair
        /// under an empty-text root, with position A03, give "Floor1.Stair - A03".
        /// </summary>
        private string GetPostionName(HDBPosition position)
        {
            string posName = "";

            if (position.Parent == null || ((StructureElement)position.Parent).Text == "")
            {
                posName = position.Text;
            }
            else
            {
                posName = string.Format("{0} - {1}", GetParentName(position.Parent), position.Text);
            }


            return posName;
        }

        /// <summary>
        /// Joins ancestor names with dots from the top down, recursing while the parent's parent
        /// has non-empty Text. The first ancestor whose parent has empty Text ends the chain, so
        /// that parent is left out. Each node visited needs a non-null Parent.
        /// </summary>
        private string GetParentName(StructureComponent parent)
        {
            string parentName = "";
            
            parentName = parent.Text;
            if (parent.Parent.Text != "")
            {
                parentName = string.Format("{0}.{1}", GetParentName(parent.Parent), parentName);
            }
            
            return parentName;
        }

        public void AddPosition(string position , HDBPosition pos)
        {
            IRailList list = pos.RailList;
        

            //Der Positionsname soll auf jeder Linie des Partslists angezeigt werden (z.B. Etage1.Stiegenhaus - A03)
            string[] splitStr = position.Split('\\');
            //Erste Auftragsebene wird weggeschnitten
            position = string.Empty;
            // The first backslash segment is dropped, the middle segments are joined with dots,
            // and the last follows after " - ". Example: "A\B\C\D" splits into four parts, the
            // loop takes B and C to give "B.C", and the result is "B.C - D".
            for (int i = 1; i <= splitStr.Length - 2; i++)
            {
                position += splitStr[i];
                if (i < splitStr.Length - 2)
                {
                    position += ".";
                }
            }

            if (splitStr.Length > 2)
            {
                position += string.Format(" - {0}", splitStr[splitStr.Length - 1]);
            }
            else
            {
                // With one or two segments only the last is kept: "A\B" becomes "B", and a name
                // without backslashes stays as it is.
                position = splitStr[splitStr.Length - 1];
            }

            

            // Empties the rows left by the previous position so their counts don't carry over.
            currentPositionPartsListSinglePositions.Clear();
            if (list != null)
            {
                for (int i = 0; i <= list.Count - 1; i++)
                {
                    for (int j = 0; j <= list[i].Elements.Count - 1; j++)
                    {


                        // Each rail element goes to the IStudRailElement overload, which uses its
                        // Marking as the row description; pos.Common.Count becomes the row's
                        // PositionCount.
                        this.AddStudRailElement(position, pos.Common.Count, list[i].Elements[j]);
                    }
                }
            }

            var latticeGirderList = pos.CAD.LatticeGirderList;

            if (latticeGirderList != null)
            {
                // Girders are added shortest first, so their rows appear in length order; girders
                // with the same name merge into one row with a higher count.
                foreach (var item in latticeGirderList.OrderBy(n => n.Length))
                {


                    this.AddStudRailElement(position, pos.Common.Count, item.Name);
                }

                
            }

            var hdbzPositionList = pos.CAD.HdbZPositions;

            if (hdbzPositionList != null)
            {
                foreach (var item in hdbzPositionList.OrderBy(n => n.ElementName))
                {


                    this.AddStudRailElement(position, pos.Common.Count, item.ElementName);
                }

            }

            if (pos.StealShearHead != null && pos.StealShearHead.Marking.Length > 0)
            {

                string stealShearHeadMarking = pos.StealShearHead.Marking;
                // A shear head whose millimetre value is below 0.0001 gets the anti-rust text
                // added to its marking, so it forms a separate row from the plain marking.
                if (pos.StealShearHead[SellaVia.Measurement.Linear.mm] < 0.0001)
                {
                    stealShearHeadMarking = string.Format("{0} {1}", stealShearHeadMarking, Resources.WithAntirustCoating);
                }
                this.AddStudRailElement(position, pos.Common.Count, stealShearHeadMarking);
            }



            // This position's rows move to the main list only now, after all duplicates inside the
            // position have been merged.
            for (int i = 0; i <= this.currentPositionPartsListSinglePositions.Count - 1; i++)
            {
                this.partsListSinglePositionsList.Add(this.currentPositionPartsListSinglePositions[i]);
            }

  
        }

        /// <summary>
        /// A matching description only raises that row's count by one; otherwise a new row with
        /// count 1 is added. Its number continues the running sequence: with 5 rows already stored
        /// and 2 in the scratch list, the new row gets number 8.
        /// </summary>
        private void AddStudRailElement(string position, int positionCount, IStudRailElement element)
        {
            for (int i = 0; i <= this.currentPositionPartsListSinglePositions.Count - 1; i++)
            {
                if (this.currentPositionPartsListSinglePositions[i].Description == element.Marking)
                {
                    ((PartsListSinglePositions)this.currentPositionPartsListSinglePositions[i]).Count += 1;
                    return;
                }
            }
            this.currentPositionPartsListSinglePositions.Add(new PartsListSinglePositions(this.partsListSinglePositionsList.Count + this.currentPositionPartsListSinglePositions.Count + 1, position,positionCount,element.Marking));
        }
        /// <summary>
        /// Same merge and numbering as the overload above, for markings that are already given as
        /// text.
        /// </summary>
        private void AddStudRailElement(string position, int positionCount, string elementMarking)
        {
            for (int i = 0; i <= this.currentPositionPartsListSinglePositions.Count - 1; i++)
            {
                if (this.currentPositionPartsListSinglePositions[i].Description == elementMarking)
                {
                    ((PartsListSinglePositions)this.currentPositionPartsListSinglePositions[i]).Count += 1;
                    return;
                }
            }
            this.currentPositionPartsListSinglePositions.Add(new PartsListSinglePositions(this.partsListSinglePositionsList.Count + this.currentPositionPartsListSinglePositions.Count + 1, position, positionCount, elementMarking));
        }
        /// <summary>
        /// Merges single rows across positions by description. PartsListSumOfPositions.Equals
        /// compares descriptions, so a match adds the row's total; otherwise a new sum row is
        /// created, numbered from 1 upwards. Example: marking M twice in a position counted 3
        /// (total 6) and four times in a position counted 1 (total 4) yields one sum row M with 10.
        /// </summary>
        public void CreateSumOfPositions()
        {

            for (int i = 0; i <= this.partsListSinglePositionsList.Count - 1; i++)
            {
                bool added = false;

                for (int j = 0; j <= this.partsListSumOfPositionsList.Count - 1; j++)
                {
                    if (((PartsListSumOfPositions)this.partsListSumOfPositionsList[j]).Equals(this.partsListSinglePositionsList[i]))
                    {
                        ((PartsListSumOfPositions)this.partsListSumOfPositionsList[j]).Add(this.partsListSinglePositionsList[i]);
                        added = true;
                        break;
                    }

                }

                if (added == false)
                {
                    this.partsListSumOfPositionsList.Add(new PartsListSumOfPositions(this.partsListSumOfPositionsList.Count + 1, this.partsListSinglePositionsList[i]));
                }
            }

        }

        #region Properties

        public List<IPartsListSinglePositions> PartsListSinglePositionsList
        {
            get { return this.partsListSinglePositionsList; }
        }

        public List<IPartsListSumOfPositions> PartsListSumOfPositionsList
        {
            get { return this.partsListSumOfPositionsList; }
        }
        #endregion

       
    }

    #region Classes

    public class PartsListSinglePositions : IPartsListSinglePositions
    {
        
        private int _CombinationsPerPosition;
        private string _Description;
        private int _No;
        private string _Position;
        private int _PositionCount;



        
        public int CombinationsPerPosition
        {
            get { return this._CombinationsPerPosition; }
        }

       
        /// <summary>
        /// Pieces needed over all copies of the position: the count per position times
        /// PositionCount, for example 2 × 3 = 6.
        /// </summary>
        public int CombinationsPerPositionTotal
        {
            get { return this._CombinationsPerPosition * this.PositionCount; }
        }
        
        public string Description
        {
            get { return this._Description; }
        }

        
        public int No
        {
            get { return this._No; }
        }

        
        public string Position
        {
            get { return this._Position; }
        }

       
        public int PositionCount
        {
            get { return this._PositionCount; }
        }

        /// <summary>
        /// Count and CombinationsPerPosition read the same field; the setter lets PartsList raise
        /// it when a description repeats.
        /// </summary>
        public int Count
        {
            get { return _CombinationsPerPosition; }
            set { _CombinationsPerPosition = value; }
        }


        
        public PartsListSinglePositions(int no, string position, int positionCount, string description)
        {
            this._No = no;
            this._Position = position;
            // Each row starts with one piece, for the element that created it.
            this._CombinationsPerPosition = 1;
            this._Description = description;
            this._PositionCount = positionCount;
        }
    }

    public class PartsListSumOfPositions : IPartsListSumOfPositions
    {
        private int _CombinationsSumTotal;
        private string _Description;
        private int _No;



       
        public int CombinationsSumTotal
        {
            get { return this._CombinationsSumTotal; }
        }

      
        public string Description
        {
            get { return this._Description; }
        }

      
        public int No
        {
            get { return this._No; }
        }

       
        /// <summary>
        /// The total starts from the first row's per-position total; further rows are added through
        /// Add.
        /// </summary>
        public PartsListSumOfPositions(int no, IPartsListSinglePositions singlePosition)
        {
            this._No = no;
            this._Description = singlePosition.Description;
            this._CombinationsSumTotal += singlePosition.CombinationsPerPositionTotal;
        }

        public void Add(IPartsListSinglePositions singlePosition)
        {
            this._CombinationsSumTotal += singlePosition.CombinationsPerPositionTotal;
        }

        /// <summary>
        /// Against a single-position row, equality means the same description, which lets
        /// CreateSumOfPositions find the sum row for a row; any other object falls back to
        /// reference equality.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is IPartsListSinglePositions)
            {
                return ((IPartsListSinglePositions)obj).Description.Equals(this._Description);

            }

            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

    #endregion
}
