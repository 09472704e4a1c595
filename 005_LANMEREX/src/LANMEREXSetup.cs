using System;
using System.Collections.Generic;

namespace LANMEREX
{
    /// <summary>
    /// Settings of the quantity window, kept in EssInfo.dqszPath + "LANMEREX.ess".
    /// </summary>
    [Serializable]
    public class LANMEREXSetup
    {
        /// <summary>
        /// Project file, relative to EssInfo.userPath; "未命名" while unsaved.
        /// </summary>
        public string Caption;
        /// <summary>
        /// 列宽: storey height (m).
        /// </summary>
        public float MinColumnWidth = 3f;
        /// <summary>
        /// 行距: slab thickness (m).
        /// </summary>
        public float RowSpacing = 0.1f;
        /// <summary>
        /// 列距: drawing scale.
        /// </summary>
        public float ColumnSpacing = 1f;
        /// <summary>
        /// Grid column widths, in column order.
        /// </summary>
        public List<int> colWidth;
    }
}
