using System;
using System.Collections;
using System.Collections.Generic;

namespace iMESChart.Option
{
    /// <summary>
    /// 饼图资料集合
    /// </summary>
    public sealed class PieDataCollection : CollectionBase
    {
        /// <summary>
        /// 索引子
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public PieData this[int index]
        {
            get
            {
                // The cast with "as" yields null instead of throwing when an element is not a
                // PieData. An index outside 0..Count-1 still throws.
                return List[index] as PieData;
            }
        }
        /// <summary>
        /// 加入饼图资料集合
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public int Add(PieData value)
        {
            // Any failure from the underlying list is swallowed, including the null rejection done
            // by CollectionBase validation. The caller then receives -1 instead of an exception.
            try
            {
                List.Add(value);
                // The new item sits at the end of the list, so its index is Count - 1. For
                // example, the third item added returns 2.
                return List.Count - 1;
            }
            catch (Exception)
            {

            }
            return -1;
        }
        /// <summary>
        /// 返回指定饼图資料索引值
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public int IndexOf(PieData value)
        {
            // Returns -1 when the item is not in the collection.
            return List.IndexOf(value);
        }
        /// <summary>
        /// 插入饼图資料在指定索引
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        public void Insert(int index, PieData value)
        {
            // Unlike Add, failures here are not caught. An index outside 0..Count throws.
            List.Insert(index, value);
        }
        /// <summary>
        /// 移除饼图資料
        /// </summary>
        /// <param name="value"></param>
        public void Remove(PieData value)
        {
            // Unlike Add, failures here are not caught. CollectionBase throws when the item is not
            // in the collection.
            List.Remove(value);
        }
        /// <summary>
        /// 饼图集合转列表
        /// </summary>
        /// <returns></returns>
        public List<PieData> ToList()
        {
            List<PieData> list = new List<PieData>();
            // Elements that are not PieData appear as null entries, which keeps list positions
            // aligned with collection indexes.
            foreach (var item in this.List)
                list.Add(item as PieData);
            return list;
        }
    }
}
