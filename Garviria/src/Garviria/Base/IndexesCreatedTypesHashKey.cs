/*
 * Keys a hashtable by a dotted type paired with a native folder pointer, so one entry stands for
 * each type-and-folder combination.
 */
using System.Runtime.InteropServices;

using Garviria.PlugIn;
using Garviria.Base;
using Garviria.Data;

namespace Garviria.Base
{
	internal unsafe class IndexesCreatedTypesHashKey  {
		public IndexesCreatedTypesHashKey(Garviria.PlugIn.DottedType pType, Odb.IObjFolder* pFolder) {
			m_pType = pType;
			m_pFolder = pFolder;
		}
		
		public override int GetHashCode() {
			// XORs the type's hash with the pointer value, which is consistent with Equals: equal
			// keys share the same type hash and the same pointer.
			return ((int)m_pType.GetHashCode() ^ (int)m_pFolder);
		}
		
		[return:MarshalAs(UnmanagedType.U1)]
		public override bool Equals(object pObject) {
			IndexesCreatedTypesHashKey tmpKey = pObject as IndexesCreatedTypesHashKey;
			if(tmpKey == null) {
				return false;
			}
			else {
				// Types compare with Equals, and folders compare by pointer identity.
				return (((m_pType.Equals(tmpKey.m_pType)) && (m_pFolder == tmpKey.m_pFolder)));
			}
		}
		
		public unsafe Garviria.PlugIn.DottedType m_pType;
		public Odb.IObjFolder* m_pFolder;
	}
}
