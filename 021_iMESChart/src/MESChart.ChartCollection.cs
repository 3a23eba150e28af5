/*
 * Keeps IChart instances in a CollectionBase and gives typed access to them. Add reports the new
 * item's index, or -1 when the base class rejects the value (for example null). ToList copies the
 * items into a separate generic list.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace iMESChart
{
    public sealed class ChartCollection : CollectionBase
    {
        public IChart this[int index]
        {
            // An item of another type added through the base's IList comes back as null.
            get { return List[index] as IChart; }
        }

        /// <summary>
        /// 向集合添加一项。
        /// </summary>
        /// <param name="value"></param>
        /// <returns>追加的结果必须能证明添加成功||失败,添加成功返回：集合新项的索引(>=0)</returns>
        public int Add(IChart value)
        {
            try
            {
                List.Add(value);
                return List.Count - 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public int IndexOf(IChart value)
        {
            return List.IndexOf(value);
        }

        public void Insert(int index, IChart value)
        {
            List.Insert(index, value);
        }

        public void Remove(IChart value)
        {
            // Throws ArgumentException if the chart is not in the collection.
            List.Remove(value);
        }

        public List<IChart> ToList()
        {
            List<IChart> list = new List<IChart>();
            foreach (object item in List)
                list.Add(item as IChart);

            return list;
        }
    }
}
