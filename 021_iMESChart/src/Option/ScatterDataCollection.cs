using System;
using System.Collections;
using System.Collections.Generic;

namespace iMESChart.Option
{
    /// <summary>
    /// 散布图资料集合
    /// </summary>
    public sealed class ScatterDataCollection : CollectionBase
    {
        /// <summary>
        /// 索引子
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public ScatterData this[int index]
        {
            get
            {
                // The cast with "as" yields null instead of throwing when an element is not a
                // ScatterData. An index outside 0..Count-1 still throws.
                return List[index] as ScatterData;
            }
        }
        /// <summary>
        /// 加入散布图资料集合
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public int Add(ScatterData value)
        {
            // Any failure from the underlying list is swallowed, including the null rejection done
            // by CollectionBase validation. The caller then receives -1 instead of an exception.
            try
            {
                List.Add(value);
                // The new item sits at the end of the list, so its index is Count - 1. For
                // example, the first item added returns 0.
                return List.Count - 1;
            }
            catch (Exception)
            {

            }
            return -1;
        }
        /// <summary>
        /// 返回指定散布图資料索引值
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public int IndexOf(ScatterData value)
        {
            // Returns -1 when the item is not in the collection.
            return List.IndexOf(value);
        }
        /// <summary>
        /// 插入散布图資料在指定索引
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        public void Insert(int index, ScatterData value)
        {
            // Unlike Add, failures here are not caught. An index outside 0..Count throws.
            List.Insert(index, value);
        }
        /// <summary>
        /// 移除散布图資料
        /// </summary>
        /// <param name="value"></param>
        public void Remove(ScatterData value)
        {
            // Unlike Add, failures here are not caught. CollectionBase throws when the item is not
            // in the collection.
            List.Remove(value);
        }
        /// <summary>
        /// 散布图集合转列表
        /// </summary>
        /// <returns></returns>
        public List<ScatterData> ToList()
        {
            List<ScatterData> list = new List<ScatterData>();
            // Elements that are not ScatterData appear as null entries, which keeps list positions
            // aligned with collection indexes.
            foreach (var item in this.List)
                list.Add(item as ScatterData);
            return list;
        }
    }
}
