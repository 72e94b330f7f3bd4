/*
 * Splits a required number of anchors into lines that aim to hold between min_nL and max_nL
 * anchors each. Full lines get max_nL; when the leftover is too small for a line of its own, the
 * counts are rebalanced into near-equal lines. Counts are returned largest first.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SOLRITO.Calculation.Kernel.SOLMENIA.Strategies
{
    internal class UniformlyAnchorCountsStrategy : IAnchorCountsStrategy
    {
        public UniformlyAnchorCountsStrategy()
        {

        }

        /// <summary>
        /// An req_nA of 0 returns an empty list through the divisible branch. A request of 1 with
        /// min 2 ends as the single line [2].
        /// </summary>
        public List<int> GetAnchorCounts(int req_nA, int min_nL, int max_nL)
        {
            List<int> keystoneLayout = new List<int>();

            //最大不可以小於最小螺栓數!
            max_nL = Math.Max(max_nL, min_nL);

            //先試算放置幾個最大行數
            int anchor_lines = req_nA / max_nL;

            //請求根數不能被整除時，剩餘根數
            int remind = req_nA - anchor_lines * max_nL;


            //===============================================================
            //如果=0，表示可以整除
            if (remind == 0)
            {
                //直接輸出最大值
                for (int i = 0; i < anchor_lines; i++)
                {
                    keystoneLayout.Add(max_nL);
                }
                return keystoneLayout;
            }

            //===============================================================
            if (remind > 0 && remind >= min_nL)
            {
                //直接輸出最大值
                for (int i = 0; i < anchor_lines; i++)
                {
                    keystoneLayout.Add(max_nL);
                }

                //多下來的放在一起
                keystoneLayout.Add(remind);
                return keystoneLayout;
            }

            //===============================================================
            //剩餘根數比最小螺栓數還少，則把剩餘的數均分此行數中的最大根數降到最小(但是極小可能剩餘數還 < 最小數)
            int deltaA = anchor_lines * (max_nL - min_nL);

            // If lowering every full line to min_nL still cannot fill a leftover line, the request
            // is raised, so the total can exceed req_nA. For example, req 5, min 4, max 4 gives
            // remind 1, a request of 8 and the result [4,4].
            if (remind + deltaA < min_nL)
            {
                //增加螺栓根數
                req_nA = req_nA + min_nL - remind;
            }

            //試算平均
            int avg_nL = req_nA / (anchor_lines + 1);
            int extra = 0;

            //如果去掉一個行數後，剩餘的根數也不足最小根數
            if (req_nA - anchor_lines * avg_nL < min_nL)
            {
                //重新計算平均根數
                avg_nL = (req_nA - min_nL) / (anchor_lines);
            }
            else
            {
                //減少行數
                anchor_lines = (req_nA / avg_nL) - 1;
                extra = req_nA - (anchor_lines + 1) * avg_nL;
            }

            for (int i = 0; i < anchor_lines; i++)
            {
                //輸出平均值
                keystoneLayout.Add(i < extra ? avg_nL + 1 : avg_nL);
            }

            //多下來的放在一起
            keystoneLayout.Add(req_nA - anchor_lines * avg_nL - extra);
            // Sorting and then reversing puts the largest counts first, the same order the first
            // two branches produce.
            keystoneLayout.Sort();
            keystoneLayout.Reverse();
            return keystoneLayout;
        }

    }
}
