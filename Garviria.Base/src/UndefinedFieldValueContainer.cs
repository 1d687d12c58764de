/*
 * Wraps a native variant value, converted to a managed value through the data store, so it can be
 * read back and compared.
 */
using System;

sealed internal class UndefinedFieldValueContainer
{
	private object	m_pValue;

	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public static bool IsSupported(CWxVariant rvtValue)
	{
		// Variants whose type maps to DBNull are unsupported.
		return Module.VariantType(rvtValue) != typeof(System.DBNull);
	}
	public UndefinedFieldValueContainer(Garviria.Base.SpitfireDataStore pDataStore, CWxVariant rvtValue)
	{
		m_pValue = null;

		Type	vt;

		vt  = Module.VariantType(rvtValue);
		m_pValue = Module.VariantAsPropertyValue(pDataStore,vt, rvtValue);
	}
	public object GetValue()
	{
		return m_pValue;
	}
	[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
	public override bool Equals(object pObject)
	{
		// Equality requires another container and then defers to the wrapped values' own Equals.
		if(pObject == null || pObject.GetType() != typeof(UndefinedFieldValueContainer)) return false;

		UndefinedFieldValueContainer	pContainer = (UndefinedFieldValueContainer)pObject;

		return m_pValue.Equals(pContainer.m_pValue);
	}
}
