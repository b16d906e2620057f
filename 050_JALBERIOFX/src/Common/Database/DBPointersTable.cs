/*
 * Lays out a pointer table whose entries point to where each data table starts. The set of entries
 * is fixed when the table is built: four 4-byte entries in distributed mode, or seven 2-byte
 * entries otherwise. AddPointer and AddExtendedAreaPointer give an entry a size and an offset. The
 * offset comes from the entries before it in m_Pointers, so InitOffset must be set first and
 * tables should be added in layout order. After every change pRefreshTable rebuilds the inherited
 * byte array from all entries.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Common.Database
{
    public class DBPointersTable : DBTable
    {
        /// <summary>
        /// AddPointer only replaces keys that are already present, so its calls never change the
        /// number of entries.
        /// </summary>
        private Dictionary<ePointer, Pointer> m_Pointers;
        /// <summary>
        /// Start offset given to the first entry. It is read inside pCreatePointer, so it has to be
        /// set before any pointer is added.
        /// </summary>
        private UInt32 m_initPointer;
        private bool m_isDistributed;

        public DBPointersTable(bool isDistributed):base(new TableKey(eDBTable.Pointers))
        {
            m_isDistributed = isDistributed;
            m_Pointers = new Dictionary<ePointer, Pointer>();
            // The distributed layout is 4 entries x 4 bytes = 16 bytes. The standalone layout is 7
            // entries x 2 bytes = 14 bytes.
            if (isDistributed)
            {
                m_Pointers.Add(ePointer.GlobalTable, new Pointer(ePointer.GlobalTable, Pointer.ePointerLenght.Dword));
                m_Pointers.Add(ePointer.N2, new Pointer(ePointer.N2, Pointer.ePointerLenght.Dword));
                m_Pointers.Add(ePointer.LON, new Pointer(ePointer.LON, Pointer.ePointerLenght.Dword));
                m_Pointers.Add(ePointer.ArrayStruct, new Pointer(ePointer.ArrayStruct, Pointer.ePointerLenght.Dword));
            }
            else
            {
                m_Pointers.Add(ePointer.Objects, new Pointer(ePointer.Objects, Pointer.ePointerLenght.Word));
                m_Pointers.Add(ePointer.NV, new Pointer(ePointer.NV, Pointer.ePointerLenght.Word));
                m_Pointers.Add(ePointer.CP, new Pointer(ePointer.CP, Pointer.ePointerLenght.Word));
                m_Pointers.Add(ePointer.N2, new Pointer(ePointer.N2, Pointer.ePointerLenght.Word));
                m_Pointers.Add(ePointer.LON, new Pointer(ePointer.LON, Pointer.ePointerLenght.Word));
                m_Pointers.Add(ePointer.CPValues, new Pointer(ePointer.CPValues, Pointer.ePointerLenght.Word));
                m_Pointers.Add(ePointer.Extended, new Pointer(ePointer.Extended, Pointer.ePointerLenght.Word));
            }
            // Writes zero-valued entries right away, so the table has its final length before any
            // data table is linked.
            pRefreshTable();
        }

        public UInt32 InitOffset
        {
            set
            { 
                m_initPointer = value;
            }
        }

        public void AddPointer(IDBTable oTable)
        {
            // A zero-size table is skipped. Its entry stays 0 (void), and pCreatePointer leaves
            // void entries out of later offsets.
            if (oTable.Size > 0)
            {
                ePointer key = ePointer.None; 
                switch (oTable.TableType.Type)
                {
                    case eDBTable.GlobalObject:
                        key = ePointer.GlobalTable;
                        break;
                    case eDBTable.Struct:
                        key = ePointer.ArrayStruct;
                        break;
                    case eDBTable.Objects:
                        key = ePointer.Objects;
                        break;
                    case eDBTable.NV:
                        key = ePointer.NV;
                        break;
                    case eDBTable.CP:
                        key = ePointer.CP;
                        break;
                    case eDBTable.N2:
                        key = ePointer.N2;
                        break;
                    case eDBTable.LON:
                        key = ePointer.LON;
                        break;
                    case eDBTable.CPValues:
                        key = ePointer.CPValues;
                        break;
                    case eDBTable.ExtendedN2:
                        //ExtendedN2 is a ghost table doesn't appear in pointer table
                        break;
                }

                // For ExtendedN2 the key stays ePointer.None. Keys that are not among the
                // pre-added keys are skipped so the table keeps its fixed length.
                if (!m_Pointers.ContainsKey(key)) return;
                Pointer p = pCreatePointer(key, (UInt32)oTable.Size);
                // Pointer is a struct, so the new value must be stored back. Replacing an existing
                // key keeps its place among the entries.
                m_Pointers[key] = p;
                pRefreshTable();
            }
            
        }

        /// <summary>
        /// Sized from the whole area rather than one table. In distributed mode Extended is not a
        /// built-in key, so this indexer adds it as a fifth entry.
        /// </summary>
        public void AddExtendedAreaPointer(IDBArea area)
        {
            Pointer p = pCreatePointer(ePointer.Extended, (UInt32)area.GetSize());
            m_Pointers[ePointer.Extended] = p;
            pRefreshTable();
        }

        private void pRefreshTable()
        {
            // Clearing first stops repeated refreshes from appending the same entries again.
            m_InnerArray.Clear();
            foreach (Pointer p in m_Pointers.Values)
            {
                // Each entry is labelled with its pointer type name and written with its bytes
                // swapped.
                AddBytes(p.PointerType.ToString(), p.GetBytes(true));
            }
        }

        private Pointer pCreatePointer(ePointer p, UInt32 size)
        { 
            Pointer.ePointerLenght bytesLen = Pointer.ePointerLenght.Word;
            if (m_isDistributed)
            {
                bytesLen = Pointer.ePointerLenght.Dword;
            }
            Pointer pointer = new Pointer(p,bytesLen);
            pointer.RelatedTableLength = size;

            // Example with InitOffset 34: Objects (size 10) is the first entry, so it gets 34. NV
            // (size 6) gets 34+10=44, and CP gets 44+6=50.
            UInt32 currOffset = m_initPointer;
            foreach(Pointer ptr in m_Pointers.Values)
            {
                if (ptr.PointerType == p)
                {
                    break;
                }
                else if (!ptr.IsVoid) 
                {
                    // Each non-void earlier entry overwrites currOffset, so the result is the end
                    // of the nearest non-void entry before p.
                    currOffset = ptr.GetCurrentValue() + ptr.RelatedTableLength;
                }
            }
            pointer.SetCurrentValue(currOffset);
            return pointer;
        }

    }
}
