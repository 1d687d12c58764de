/*
 * Wraps a native variant converted to a property value for a data store. IsSupported rejects
 * variants whose type maps to DBNull. Equals compares the wrapped values.
 */
using System.Runtime.InteropServices;
using System.Security;

using Garviria.Data;
using Garviria.Base;
using Garviria.Std;

sealed internal class UndefinedFieldValueContainer
{
   [return: MarshalAs(UnmanagedType.U1)]
   public static unsafe bool IsSupported(CWxVariant* rvtValue)
   {
      int num;
      // A variant that maps to DBNull gives 0, which means false. Every other type gives 1, which
      // means true.
      if (Module.VariantType((tagVARIANT *)rvtValue) == typeof(System.DBNull))
      {
         num = 0;
      }
      else
      {
         num = 1;
      }
      return num != 0;
   }
   
   public unsafe UndefinedFieldValueContainer(SpitfireDataStore pDataStore, CWxVariant *rvtValue)
   {
      m_pValue = null;

      // The variant's .NET type chooses how VariantAsPropertyValue converts it for this data
      // store.
      System.Type type = Module.VariantType((tagVARIANT *)rvtValue);
      m_pValue = Module.VariantAsPropertyValue(pDataStore, type, (tagVARIANT *)rvtValue);
   }

   public object GetValue()
   {
      return m_pValue;
   }
   
   [return: MarshalAs(UnmanagedType.U1)]
   public override bool Equals(object pObject)
   {
      // Only exact instances of this type compare equal. A null argument returns false.
      if (pObject == null || pObject.GetType() != typeof(UndefinedFieldValueContainer))
      {
         return false;
      }
      UndefinedFieldValueContainer undefinedFieldValueContainer = (UndefinedFieldValueContainer)pObject;
      // Equality is delegated to the wrapped value's Equals, so two containers are equal when
      // their converted values are equal.
      return m_pValue.Equals(undefinedFieldValueContainer.m_pValue);
   }

   private object m_pValue;
   
}
