/*
 * Walks an SQL expression through EvaluateOperator and collects every dotted type that the
 * expression compares against, which GetTypes then returns as an array.
 */
using System;
using System.Collections;

using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
   class SpitfireDottedTypeFinder
   {
      public SpitfireDottedTypeFinder()
      {
         m_pDottedTypes = new ArrayList();
      }

      public DottedType[] GetTypes()
      {
         return (DottedType[])m_pDottedTypes.ToArray(typeof(DottedType));
      }

      public object EvaluateOperator(SqlOperator oper, System.Type nodeType, object[] operands)
      {
         // Unary operators pass their operand through. Only Equals and Match can record a type.
         // Every path returns string.Empty.
         switch (oper)
         {
            case SqlOperator.Negate:
               return operands[0];
            case SqlOperator.Not:
               return operands[0];
            case SqlOperator.UnaryPlus:
               return operands[0];
            case SqlOperator.Equals:
            case SqlOperator.Match:
               {
                  if (operands[0] != null && operands[1] != null)
                  {
                     // The field name must be the first operand, so a comparison written with the
                     // value first records nothing.
                     if (operands[0].ToString().Equals(Item.FieldDottedType.Name))
                     {
                        string pDottedType = Module.patchUpDottedTypeWildcard(operands[1].ToString());
                        
                        // Duplicates are kept, so GetTypes can return the same type more than
                        // once, in the order it was found.
                        m_pDottedTypes.Add(new DottedType(pDottedType));
                     }
                  }
               }
               break;
         }
         return string.Empty;
      }
      private ArrayList m_pDottedTypes;
   }
}
