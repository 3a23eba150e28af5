/*
 * Stores Option.Grid items in a CollectionBase with typed get, add, insert, remove and copy
 * methods. Add returns the appended item's index, or -1 when the base class refuses the value.
 */
using iMESChart.Option;
using System;
using System.Collections;
using System.Collections.Generic;

namespace iMESChart
{
    public sealed class GridCollection : CollectionBase
    {
        /// <summary>
        /// The type is written as Option.Grid because, inside namespace iMESChart, the bare name
        /// Grid binds to the namespace iMESChart.Grid before any imported type.
        /// </summary>
        public Option.Grid this[int index]
        {
            get { return List[index] as Option.Grid; }
        }

        /// <summary>
        /// 向集合添加一项。
        /// </summary>
        /// <param name="value"></param>
        /// <returns>追加的结果必须能证明添加成功||失败,添加成功返回：集合新项的索引(>=0)</returns>
        public int Add(Option.Grid value)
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

        public int IndexOf(Option.Grid value)
        {
            return List.IndexOf(value);
        }

        public void Insert(int index, Option.Grid value)
        {
            List.Insert(index, value);
        }

        public void Remove(Option.Grid value)
        {
            List.Remove(value);
        }

        public List<Option.Grid> ToList()
        {
            List<Option.Grid> list = new List<Option.Grid>();
            // Items that are not Option.Grid become null entries in the copy.
            foreach (object item in List)
                list.Add(item as Option.Grid);

            return list;
        }
    }
}
