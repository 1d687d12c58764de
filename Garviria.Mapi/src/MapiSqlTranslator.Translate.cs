using System;
using System.Collections;
using Garviria.Data;

namespace Garviria.Mapi
{
	/// <summary>
	/// Turns a query's condition into a MAPI restriction. The condition is walked bottom up: a
	/// field becomes a MapiSqlPropTag, a constant or parameter its value, and each operator a
	/// MapiSqlRestriction whose nested restrictions and values live in the translator's buffer.
	/// </summary>
	internal partial class MapiSqlTranslator
	{
		internal const uint RES_AND = 0;
		internal const uint RES_OR = 1;
		internal const uint RES_NOT = 2;
		internal const uint RES_CONTENT = 3;
		internal const uint RES_PROPERTY = 4;
		internal const uint RES_COMPAREPROPS = 5;
		internal const uint RES_EXIST = 8;

		internal const uint RELOP_LT = 0;
		internal const uint RELOP_LE = 1;
		internal const uint RELOP_GT = 2;
		internal const uint RELOP_GE = 3;
		internal const uint RELOP_EQ = 4;
		internal const uint RELOP_NE = 5;

		internal const uint FL_FULLSTRING = 0x00000;
		internal const uint FL_SUBSTRING = 0x00001;
		internal const uint FL_PREFIXED = 0x00002;
		internal const uint FL_IGNORECASE = 0x10000;

		// A multi-valued property compared value by value.
		internal const uint MVI_FLAG = 0x3000;

		/// <summary>
		/// The restriction for the condition, in the buffer; null for a condition that every row
		/// meets.
		/// </summary>
		internal static unsafe _SRestriction* Translate(CMhBuffer* rBuffer, FieldMap pFieldMap, SqlWhere where, object[] arguments)
		{
			if (where.IsMatchAll)
				return null;

			MapiSqlTranslator translator = new MapiSqlTranslator(rBuffer, pFieldMap);
			object result = where.Evaluate(new SqlEvaluateOperatorCallback(translator.EvaluateOperator), arguments);
			MapiSqlRestriction restriction = translator.ToRestriction(translator.ToOperand(result));
			if (restriction == null)
				return null;

			_SRestriction* pRestriction = translator.AllocRestrictions(1);
			*pRestriction = restriction.r;
			return pRestriction;
		}

		/// <summary>The fields a condition names, so the field map can give them tags.</summary>
		internal static ColumnMap GetFields(SqlWhere where, object[] arguments)
		{
			ColumnMap fields = new ColumnMap();
			if (!where.IsMatchAll)
			{
				object result = where.Evaluate(delegate(SqlOperator oper, Type nodeType, object[] operands)
				{
					foreach (object operand in operands)
					{
						if (operand is FieldId)
							fields.Add((FieldId)operand);
					}
					return null;
				}, arguments);
				if (result is FieldId)
					fields.Add((FieldId)result);
			}
			return fields;
		}

		private unsafe _SRestriction* AllocRestrictions(int count)
		{
			return (_SRestriction*)m_rBuffer->Allocate((uint)(sizeof(_SRestriction) * count));
		}

		/// <summary>A field as its tag, a constant or parameter as its value; restrictions stay.</summary>
		private object ToOperand(object operand)
		{
			FieldId fieldId = operand as FieldId;
			if (fieldId != null)
			{
				uint propTag = m_pFieldMap.FieldIdToPropTag(fieldId);
				if (propTag == 0)
					throw new QueryTooComplexException(String.Format("Field '{0}' is not a MAPI property.", fieldId.Name));
				return new MapiSqlPropTag(propTag);
			}

			SqlConstant constant = operand as SqlConstant;
			if (constant != null)
				return constant.Value;
			return operand;
		}

		/// <summary>
		/// A condition operand as a restriction: a boolean property stands for "is TRUE", the
		/// constant TRUE for no restriction (null) and FALSE for an empty OR, which no row meets.
		/// </summary>
		private unsafe MapiSqlRestriction ToRestriction(object operand)
		{
			MapiSqlRestriction restriction = operand as MapiSqlRestriction;
			if (restriction != null)
				return restriction;

			MapiSqlPropTag propTag = operand as MapiSqlPropTag;
			if (propTag != null && (propTag.ulPropTag & 0xFFFF) == MapiConst.PT_BOOLEAN)
				return Compare(RELOP_EQ, propTag, true);

			if (operand is bool)
			{
				if ((bool)operand)
					return null;
				restriction = new MapiSqlRestriction();
				restriction.r.rt = RES_OR;
				restriction.r.res.resOr.cRes = 0;
				restriction.r.res.resOr.lpRes = null;
				return restriction;
			}

			throw new QueryTooComplexException("The condition is not a comparison MAPI can restrict on.");
		}

		private unsafe _SPropValue* AllocValue(uint propTag, object value)
		{
			_SPropValue* pValue = (_SPropValue*)m_rBuffer->Allocate((uint)sizeof(_SPropValue));
			FieldMap.ObjectToSPropValue(propTag, value, pValue, m_rBuffer);
			return pValue;
		}

		private unsafe MapiSqlRestriction Compare(uint relop, MapiSqlPropTag propTag, object value)
		{
			MapiSqlRestriction restriction = new MapiSqlRestriction();
			uint ulPropTag = propTag.ulPropTag;

			// A NULL value asks whether the property is there at all.
			if (value == null || value is DBNull)
			{
				if (relop != RELOP_EQ && relop != RELOP_NE)
					throw new QueryTooComplexException("NULL can only be compared for equality.");
				restriction.r.rt = RES_EXIST;
				restriction.r.res.resExist.ulPropTag = ulPropTag;
				return relop == RELOP_EQ ? Not(restriction) : restriction;
			}

			// A multi-valued property is compared element by element.
			if ((ulPropTag & MapiConst.MV_FLAG) != 0 && !(value is Array))
			{
				ulPropTag |= MVI_FLAG;
				restriction.r.rt = RES_PROPERTY;
				restriction.r.res.resProperty.relop = relop;
				restriction.r.res.resProperty.ulPropTag = ulPropTag;
				restriction.r.res.resProperty.lpProp = AllocValue(ulPropTag & ~MVI_FLAG, value);
				return restriction;
			}

			restriction.r.rt = RES_PROPERTY;
			restriction.r.res.resProperty.relop = relop;
			restriction.r.res.resProperty.ulPropTag = ulPropTag;
			restriction.r.res.resProperty.lpProp = AllocValue(ulPropTag, value);
			return restriction;
		}

		private unsafe MapiSqlRestriction Not(MapiSqlRestriction inner)
		{
			MapiSqlRestriction restriction = new MapiSqlRestriction();
			restriction.r.rt = RES_NOT;
			restriction.r.res.resNot.lpRes = AllocRestrictions(1);
			*restriction.r.res.resNot.lpRes = inner.r;
			return restriction;
		}

		private unsafe MapiSqlRestriction Combine(uint rt, MapiSqlRestriction[] parts)
		{
			MapiSqlRestriction restriction = new MapiSqlRestriction();
			restriction.r.rt = rt;
			restriction.r.res.resAnd.cRes = (uint)parts.Length;
			restriction.r.res.resAnd.lpRes = AllocRestrictions(Math.Max(parts.Length, 1));
			for (int i = 0; i < parts.Length; i++)
				restriction.r.res.resAnd.lpRes[i] = parts[i].r;
			return restriction;
		}

		/// <summary>
		/// Combines two conditions; TRUE (null) drops out of an AND and makes an OR true.
		/// </summary>
		private MapiSqlRestriction Combine(uint rt, object left, object right)
		{
			MapiSqlRestriction a = ToRestriction(left), b = ToRestriction(right);
			if (a == null || b == null)
			{
				if (rt == RES_OR)
					return null;
				return a == null ? b : a;
			}
			return Combine(rt, new MapiSqlRestriction[] { a, b });
		}

		private static uint Relop(SqlOperator oper)
		{
			switch (oper)
			{
				case SqlOperator.EqualTo: return RELOP_EQ;
				case SqlOperator.NotEqualTo: return RELOP_NE;
				case SqlOperator.LessThan: return RELOP_LT;
				case SqlOperator.LessThanOrEqualTo: return RELOP_LE;
				case SqlOperator.GreaterThan: return RELOP_GT;
				default: return RELOP_GE;
			}
		}

		/// <summary>The relation seen from the other side: a &lt; b is b &gt; a.</summary>
		private static uint Reverse(uint relop)
		{
			switch (relop)
			{
				case RELOP_LT: return RELOP_GT;
				case RELOP_LE: return RELOP_GE;
				case RELOP_GT: return RELOP_LT;
				case RELOP_GE: return RELOP_LE;
			}
			return relop;
		}

		/// <summary>
		/// A text pattern as a content restriction: "text" whole, "text*" as prefix, "*text*" as
		/// substring, all ignoring case. Other uses of * and ? cannot be put to MAPI.
		/// </summary>
		private unsafe MapiSqlRestriction Match(MapiSqlPropTag propTag, object pattern)
		{
			string text = pattern as string;
			if (text == null)
				throw new QueryTooComplexException("MATCH needs a text pattern.");

			uint fuzzyLevel = FL_FULLSTRING;
			if (text.Length > 1 && text.StartsWith("*") && text.EndsWith("*"))
			{
				fuzzyLevel = FL_SUBSTRING;
				text = text.Substring(1, text.Length - 2);
			}
			else if (text.EndsWith("*"))
			{
				fuzzyLevel = FL_PREFIXED;
				text = text.Substring(0, text.Length - 1);
			}
			if (text.IndexOf('*') >= 0 || text.IndexOf('?') >= 0)
				throw new QueryTooComplexException(String.Format("The pattern '{0}' cannot be put to MAPI.", pattern));

			uint ulPropTag = propTag.ulPropTag;
			if ((ulPropTag & MapiConst.MV_FLAG) != 0)
				ulPropTag |= MVI_FLAG;

			MapiSqlRestriction restriction = new MapiSqlRestriction();
			restriction.r.rt = RES_CONTENT;
			restriction.r.res.resContent.ulFuzzyLevel = fuzzyLevel | FL_IGNORECASE;
			restriction.r.res.resContent.ulPropTag = ulPropTag;
			restriction.r.res.resContent.lpProp = AllocValue(ulPropTag & ~MVI_FLAG, text);
			return restriction;
		}

		private object EvaluateOperator(SqlOperator oper, Type nodeType, object[] operands)
		{
			for (int i = 0; i < operands.Length; i++)
				operands[i] = ToOperand(operands[i]);

			switch (oper)
			{
				case SqlOperator.And:
					return (object)Combine(RES_AND, operands[0], operands[1]) ?? true;

				case SqlOperator.Or:
					return (object)Combine(RES_OR, operands[0], operands[1]) ?? true;

				case SqlOperator.Not:
				{
					MapiSqlRestriction inner = ToRestriction(operands[0]);
					return inner == null ? false : Not(inner);
				}

				case SqlOperator.EqualTo:
				case SqlOperator.NotEqualTo:
				case SqlOperator.LessThan:
				case SqlOperator.LessThanOrEqualTo:
				case SqlOperator.GreaterThan:
				case SqlOperator.GreaterThanOrEqualTo:
				{
					MapiSqlPropTag left = operands[0] as MapiSqlPropTag, right = operands[1] as MapiSqlPropTag;
					if (left != null && right != null)
					{
						MapiSqlRestriction restriction = new MapiSqlRestriction();
						restriction.r.rt = RES_COMPAREPROPS;
						restriction.r.res.resCompareProps.relop = Relop(oper);
						restriction.r.res.resCompareProps.ulPropTag1 = left.ulPropTag;
						restriction.r.res.resCompareProps.ulPropTag2 = right.ulPropTag;
						return restriction;
					}
					if (left != null)
						return Compare(Relop(oper), left, operands[1]);
					if (right != null)
						return Compare(Reverse(Relop(oper)), right, operands[0]);
					throw new QueryTooComplexException("A comparison needs a field.");
				}

				case SqlOperator.Match:
				{
					MapiSqlPropTag propTag = operands[0] as MapiSqlPropTag;
					if (propTag == null)
						throw new QueryTooComplexException("MATCH needs a field on its left.");
					return Match(propTag, operands[1]);
				}

				case SqlOperator.IntersectElements:
				{
					// field CONTAINS value (or any of the values of an array)
					MapiSqlPropTag propTag = operands[0] as MapiSqlPropTag;
					if (propTag == null || operands[1] is MapiSqlPropTag)
						throw new QueryTooComplexException("CONTAINS needs a field on its left and values on its right.");
					ArrayList parts = new ArrayList();
					if (operands[1] is Array && !(operands[1] is byte[]))
					{
						foreach (object value in (Array)operands[1])
							parts.Add(Compare(RELOP_EQ, propTag, value));
					}
					else
					{
						parts.Add(Compare(RELOP_EQ, propTag, operands[1]));
					}
					if (parts.Count == 1)
						return parts[0];
					return Combine(RES_OR, (MapiSqlRestriction[])parts.ToArray(typeof(MapiSqlRestriction)));
				}

				case SqlOperator.Negate:
				case SqlOperator.UnaryPlus:
					if (operands[0] is MapiSqlPropTag || operands[0] is MapiSqlRestriction || operands[0] == null)
						break;
					if (oper == SqlOperator.UnaryPlus)
						return operands[0];
					if (operands[0] is int)
						return -(int)operands[0];
					if (operands[0] is long)
						return -(long)operands[0];
					return -Convert.ToDouble(operands[0]);
			}

			throw new QueryTooComplexException(String.Format("Operator {0} cannot be put to MAPI.", oper));
		}
	}
}
