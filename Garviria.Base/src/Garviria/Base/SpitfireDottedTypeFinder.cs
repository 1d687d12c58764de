/*
 * Acts as an operator evaluator over a query and collects each dotted type named in an equality
 * against the dotted-type field, for GetTypes to return afterwards.
 */
using System;
using System.Collections;
using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
	internal class SpitfireDottedTypeFinder
	{
		private ArrayList		m_pDottedTypes;

		public SpitfireDottedTypeFinder()
		{
			m_pDottedTypes = new ArrayList();
		}
		public object EvaluateOperator(SqlOperator	oper,Type nodeType,object[] operands)
		{
			switch(oper) {
				// Set operators pass their first operand through unchanged.
				case SqlOperator.IntersectElements:		return operands[0];
				case SqlOperator.Intersect:				return operands[0];
				case SqlOperator.Union:					return operands[0];
			}

			if(oper == SqlOperator.EqualTo
			&& operands[0] != null && operands[1] != null) {
				// Records a type only when the left operand's text equals the field name exactly,
				// as an ordinal, case-sensitive match; reversed operands are not recorded.
				if(operands[0].ToString().Equals(Item.FieldDottedType.Name) == true) {
					string	pStagingType;

					pStagingType = Module.StripQuotes(operands[1].ToString());
					m_pDottedTypes.Add(new DottedType(pStagingType));
				}
			}

			return "";
		}
		public DottedType[] GetTypes()
		{
			// Types come back in the order found, and duplicates are kept.
			return  ((DottedType[])m_pDottedTypes.ToArray(typeof(DottedType)));
		}
	}
}
