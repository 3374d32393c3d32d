/*
 * Wraps a list of Aspose resources as an IResources collection. Item builds a new AsposeResource
 * fixed at the requested position. Enumeration hands out one shared AsposeResource whose Index
 * follows the enumerator from 0 to Count - 1.
 */
using Aspose.Tasks;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Galvator.Risk.Schedule8
{
    internal class AsposeResources : IResources
    {
        #region Private variables
        private readonly List<Resource> m_ResourceList;
        #endregion


        #region Internal Implementation


        public AsposeResources(List<Resource> p_ResourceList)
        {
            m_ResourceList = p_ResourceList;
        }

        public IEnumerator GetEnumerator()
        {
            return new MyEnumerator(m_ResourceList);
        }

        public void Dispose()
        {
        }

        public IResource Item(int index)
        {
            // The index is not checked here. An out-of-range index fails only when a property of
            // the returned object is read.
            return new AsposeResource(m_ResourceList, index);
        }


        int IResources.Count
        {
            get { return m_ResourceList.Count; }
        }

        #endregion

        private class MyEnumerator : IEnumerator
        {
            private readonly List<Resource> m_ResourceList;
            /// <summary>
            /// Shared across all steps, so a caller that stores Current must copy the values it
            /// needs before the next MoveNext.
            /// </summary>
            private readonly AsposeResource m_Resource;

            int m_Position = -1;

            public MyEnumerator(List<Resource> p_List)
            {
                m_ResourceList = p_List;
                m_Resource = new AsposeResource(p_List);
            }

            private IEnumerator getEnumerator()
            {
                return this;
            }

            public bool MoveNext()
            {
                m_Position++;
                // Starting at -1, the first call moves to position 0. For three resources it
                // returns true three times, then false.
                return (m_Position < m_ResourceList.Count);
            }

            public void Reset()
            {
                m_Position = -1;
            }

            public object Current
            {
                get
                {
                    try
                    {
                        m_Resource.Index = m_Position;
                        return m_Resource;
                    }
                    catch (IndexOutOfRangeException)
                    {
                        throw new InvalidOperationException();
                    }
                }
            }
        }
    }
}
