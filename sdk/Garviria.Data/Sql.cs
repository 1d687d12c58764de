using System;
using System.Collections;
using System.Globalization;
using System.Text;
using Garviria.PlugIn;

namespace Garviria.Data
{
	/// <summary>
	/// The operators of a query's expressions.
	/// </summary>
	public enum SqlOperator
	{
		Or,
		And,
		Not,
		EqualTo,
		Equals = EqualTo,
		NotEqualTo,
		LessThan,
		LessThanOrEqualTo,
		GreaterThan,
		GreaterThanOrEqualTo,
		/// <summary>Text or dotted type against a pattern: * any run, ? one character.</summary>
		Match,
		/// <summary>An array field holds the value (or one of the values) given: CONTAINS.</summary>
		IntersectElements,
		/// <summary>The elements two arrays share: INTERSECT.</summary>
		Intersect,
		/// <summary>The elements of either array: UNION.</summary>
		Union,
		Add,
		Subtract,
		Multiply,
		Divide,
		Negate,
		UnaryPlus,
	}

	/// <summary>
	/// Called for each operator while a condition is walked: the operator, the node's result
	/// type and the results of its operands. Field operands come as their FieldId, constants and
	/// parameters as SqlConstant (whose ToString is the value written as SQL).
	/// </summary>
	public delegate object SqlEvaluateOperatorCallback(SqlOperator oper, Type nodeType, object[] operands);

	public class SqlSyntaxException : ApplicationException
	{
		public SqlSyntaxException(string message) : base(message) { }
	}

	/// <summary>
	/// A query a database cannot carry out.
	/// </summary>
	public class QueryTooComplexException : ApplicationException
	{
		public QueryTooComplexException(string message) : base(message) { }
	}

	#region Expression tree

	public abstract class SqlNode
	{
		/// <summary>
		/// The type of the node's value as far as the query shows it.
		/// </summary>
		public abstract Type NodeType { get; }

		internal abstract object Evaluate(Row row, object[] parameters);
		internal abstract object Evaluate(SqlEvaluateOperatorCallback callback, object[] parameters);
		internal abstract void Write(StringBuilder text);

		public override string ToString()
		{
			StringBuilder text = new StringBuilder();
			Write(text);
			return text.ToString();
		}
	}

	public sealed class SqlFieldNode : SqlNode
	{
		private FieldId fFieldId;
		public SqlFieldNode(FieldId fieldId) { fFieldId = fieldId; }
		public FieldId FieldId { get { return fFieldId; } }
		public override Type NodeType { get { return fFieldId.FieldType; } }
		internal override object Evaluate(Row row, object[] parameters) { return row[fFieldId]; }
		internal override object Evaluate(SqlEvaluateOperatorCallback callback, object[] parameters) { return fFieldId; }
		internal override void Write(StringBuilder text) { text.Append('[').Append(fFieldId.Name).Append(']'); }
	}

	public sealed class SqlConstantNode : SqlNode
	{
		private object fValue;
		public SqlConstantNode(object value) { fValue = value; }
		public object Value { get { return fValue; } }
		public override Type NodeType { get { return fValue == null ? typeof(object) : fValue.GetType(); } }
		internal override object Evaluate(Row row, object[] parameters) { return fValue; }
		internal override object Evaluate(SqlEvaluateOperatorCallback callback, object[] parameters) { return new SqlConstant(fValue); }
		internal override void Write(StringBuilder text) { text.Append(SqlConstant.ToSql(fValue)); }
	}

	/// <summary>
	/// A place for a value given with the query: ? (the next one) or @n (the n-th, from 0).
	/// </summary>
	public sealed class SqlParameterNode : SqlNode
	{
		private int fIndex;
		public SqlParameterNode(int index) { fIndex = index; }
		public int Index { get { return fIndex; } }
		public override Type NodeType { get { return typeof(object); } }

		public object GetValue(object[] parameters)
		{
			if (parameters == null || fIndex >= parameters.Length)
				throw new ArgumentException(String.Format("The query needs parameter {0}, which was not given.", fIndex));
			return parameters[fIndex];
		}

		internal override object Evaluate(Row row, object[] parameters) { return GetValue(parameters); }
		internal override object Evaluate(SqlEvaluateOperatorCallback callback, object[] parameters) { return new SqlConstant(GetValue(parameters)); }
		internal override void Write(StringBuilder text) { text.Append('@').Append(fIndex.ToString(CultureInfo.InvariantCulture)); }
	}

	public sealed class SqlOperatorNode : SqlNode
	{
		private SqlOperator fOperator;
		private SqlNode[] fOperands;

		public SqlOperatorNode(SqlOperator oper, params SqlNode[] operands)
		{
			fOperator = oper;
			fOperands = operands;
		}

		public SqlOperator Operator { get { return fOperator; } }
		public SqlNode[] Operands { get { return fOperands; } }

		public override Type NodeType
		{
			get
			{
				switch (fOperator)
				{
					case SqlOperator.Intersect:
					case SqlOperator.Union:
						return typeof(object[]);
					case SqlOperator.Add:
					case SqlOperator.Subtract:
					case SqlOperator.Multiply:
					case SqlOperator.Divide:
					case SqlOperator.Negate:
					case SqlOperator.UnaryPlus:
						return fOperands[0].NodeType;
					default:
						return typeof(bool);
				}
			}
		}

		internal override object Evaluate(SqlEvaluateOperatorCallback callback, object[] parameters)
		{
			object[] operands = new object[fOperands.Length];
			for (int i = 0; i < operands.Length; i++)
				operands[i] = fOperands[i].Evaluate(callback, parameters);
			return callback(fOperator, NodeType, operands);
		}

		internal override object Evaluate(Row row, object[] parameters)
		{
			switch (fOperator)
			{
				case SqlOperator.And:
					return SqlValues.IsTrue(fOperands[0].Evaluate(row, parameters)) && SqlValues.IsTrue(fOperands[1].Evaluate(row, parameters));
				case SqlOperator.Or:
					return SqlValues.IsTrue(fOperands[0].Evaluate(row, parameters)) || SqlValues.IsTrue(fOperands[1].Evaluate(row, parameters));
				case SqlOperator.Not:
					return !SqlValues.IsTrue(fOperands[0].Evaluate(row, parameters));
			}

			object[] values = new object[fOperands.Length];
			for (int i = 0; i < values.Length; i++)
				values[i] = fOperands[i].Evaluate(row, parameters);
			return SqlValues.Apply(fOperator, values);
		}

		internal override void Write(StringBuilder text)
		{
			if (fOperands.Length == 1)
			{
				text.Append(fOperator == SqlOperator.Not ? "NOT " : fOperator == SqlOperator.Negate ? "-" : "+");
				WriteOperand(text, fOperands[0]);
				return;
			}
			WriteOperand(text, fOperands[0]);
			text.Append(' ').Append(SqlParser.OperatorText(fOperator)).Append(' ');
			WriteOperand(text, fOperands[1]);
		}

		private static void WriteOperand(StringBuilder text, SqlNode node)
		{
			if (node is SqlOperatorNode && ((SqlOperatorNode)node).fOperands.Length > 1)
			{
				text.Append('(');
				node.Write(text);
				text.Append(')');
			}
			else
			{
				node.Write(text);
			}
		}
	}

	/// <summary>
	/// A constant or parameter value as handed to a SqlEvaluateOperatorCallback.
	/// </summary>
	public sealed class SqlConstant
	{
		private object fValue;

		public SqlConstant(object value) { fValue = value; }

		public object Value { get { return fValue; } }

		/// <summary>
		/// The value written as SQL: 'text' (quotes doubled), numbers invariant, TRUE/FALSE, NULL,
		/// dates as #yyyy-MM-dd HH:mm:ss#.
		/// </summary>
		public override string ToString()
		{
			return ToSql(fValue);
		}

		public static string ToSql(object value)
		{
			if (value == null || value is DBNull)
				return "NULL";
			if (value is bool)
				return (bool)value ? "TRUE" : "FALSE";
			if (value is DateTime)
				return "#" + ((DateTime)value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "#";
			if (value is Enum)
				return Convert.ToInt64(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
			if (value is IConvertible && !(value is string) && !(value is char))
				return ((IConvertible)value).ToString(CultureInfo.InvariantCulture);
			return "'" + value.ToString().Replace("'", "''") + "'";
		}
	}

	#endregion

	#region Clauses

	public sealed class SqlSelectEntry
	{
		private FieldId fFieldId;
		private SqlNode fExpressionRoot;

		public SqlSelectEntry(FieldId fieldId) { fFieldId = fieldId; }
		public SqlSelectEntry(SqlNode expressionRoot) { fExpressionRoot = expressionRoot; }

		/// <summary>
		/// The field selected; null for a computed entry.
		/// </summary>
		public FieldId FieldId { get { return fFieldId; } }

		/// <summary>
		/// The expression of a computed entry; null for a plain field.
		/// </summary>
		public SqlNode ExpressionRoot { get { return fExpressionRoot; } }

		public override string ToString()
		{
			return fExpressionRoot != null ? fExpressionRoot.ToString() : "[" + fFieldId.Name + "]";
		}
	}

	public sealed class SqlSelect
	{
		private bool fDistinct;
		private SqlSelectEntry[] fEntries;

		public SqlSelect(bool distinct, SqlSelectEntry[] entries)
		{
			fDistinct = distinct;
			fEntries = entries == null ? new SqlSelectEntry[0] : entries;
		}

		public bool Distinct { get { return fDistinct; } }

		/// <summary>
		/// The entries selected; none for SELECT *.
		/// </summary>
		public SqlSelectEntry[] Entries { get { return fEntries; } }

		public bool IsAllFields { get { return fEntries.Length == 0; } }

		public override string ToString()
		{
			StringBuilder text = new StringBuilder("SELECT ");
			if (fDistinct)
				text.Append("DISTINCT ");
			if (fEntries.Length == 0)
				text.Append('*');
			for (int i = 0; i < fEntries.Length; i++)
				text.Append(i == 0 ? "" : ", ").Append(fEntries[i]);
			return text.ToString();
		}
	}

	/// <summary>
	/// A query's condition. MatchAll (no condition) selects every item, MatchNone none.
	/// </summary>
	public sealed class SqlWhere
	{
		public static readonly SqlWhere MatchAll = new SqlWhere(null);
		public static readonly SqlWhere MatchNone = new SqlWhere(new SqlConstantNode(false));

		private SqlNode fRoot;

		public SqlWhere(SqlNode root)
		{
			fRoot = root;
		}

		public static SqlWhere Parse(string condition)
		{
			return new SqlParser(condition).ParseCondition();
		}

		/// <summary>
		/// The condition's expression; null for MatchAll.
		/// </summary>
		public SqlNode Root { get { return fRoot; } }

		public bool IsMatchAll { get { return fRoot == null; } }

		public bool IsMatchNone { get { return this == MatchNone; } }

		/// <summary>
		/// Whether the row meets the condition.
		/// </summary>
		public bool Evaluate(Row row, object[] parameters)
		{
			return fRoot == null || SqlValues.IsTrue(fRoot.Evaluate(row, parameters));
		}

		/// <summary>
		/// Walks the condition bottom up, calling back for each operator with its operands'
		/// results, and returns the callback's result for the top node (a lone field gives its
		/// FieldId, a lone constant its SqlConstant; MatchAll gives null).
		/// </summary>
		public object Evaluate(SqlEvaluateOperatorCallback callback, object[] parameters)
		{
			return fRoot == null ? null : fRoot.Evaluate(callback, parameters);
		}

		public override string ToString()
		{
			return fRoot == null ? "" : fRoot.ToString();
		}
	}

	/// <summary>
	/// SELECT [DISTINCT] * | entry, ... [WHERE condition]. Fields are named as registered
	/// (plain or in [brackets]); text is quoted with ', dates with #; values may be given as
	/// parameters, ? or @n.
	/// </summary>
	public sealed class SqlQuery
	{
		private SqlSelect fSelect;
		private SqlWhere fWhere;

		public SqlQuery(SqlSelect select, SqlWhere where)
		{
			fSelect = select;
			fWhere = where == null ? SqlWhere.MatchAll : where;
		}

		public static SqlQuery Parse(string query)
		{
			return new SqlParser(query).ParseQuery();
		}

		public SqlSelect Select { get { return fSelect; } }
		public SqlWhere Where { get { return fWhere; } }

		public override string ToString()
		{
			return fWhere.IsMatchAll ? fSelect.ToString() : fSelect + " WHERE " + fWhere;
		}
	}

	/// <summary>
	/// A query with the values of its parameters.
	/// </summary>
	public sealed class SqlQueryWithParameters
	{
		private SqlQuery fQuery;
		private object[] fParameters;

		public SqlQueryWithParameters(SqlQuery query, object[] parameters)
		{
			fQuery = query;
			fParameters = parameters == null ? new object[0] : parameters;
		}

		public SqlQuery Query { get { return fQuery; } }
		public object[] Parameters { get { return fParameters; } }

		/// <summary>
		/// The row with the selected fields of the given row, when it meets the condition; else
		/// null.
		/// </summary>
		public Row Select(Row row)
		{
			if (!fQuery.Where.Evaluate(row, fParameters))
				return null;
			SqlSelectEntry[] entries = fQuery.Select.Entries;
			if (entries.Length == 0)
				return row;
			Row pResult = new Row();
			for (int i = 0; i < entries.Length; i++)
			{
				if (entries[i].ExpressionRoot != null)
					throw new QueryTooComplexException("Expressions not supported in SELECT clause.");
				pResult[entries[i].FieldId] = row[entries[i].FieldId];
			}
			return pResult;
		}
	}

	#endregion

	#region Parsing and evaluation

	internal sealed class SqlParser
	{
		private enum Token { End, Name, Text, Number, Date, Parameter, Symbol }

		private string fText;
		private int fPosition;
		private Token fToken;
		private string fValue;
		private int fNextParameter;

		public SqlParser(string text)
		{
			if (text == null)
				throw new ArgumentNullException("text");
			fText = text;
			Next();
		}

		public SqlQuery ParseQuery()
		{
			Expect("SELECT");
			bool distinct = Accept("DISTINCT");
			ArrayList entries = new ArrayList();
			if (!Accept("*"))
			{
				do
				{
					SqlNode node = ParseExpression();
					entries.Add(node is SqlFieldNode ? new SqlSelectEntry(((SqlFieldNode)node).FieldId) : new SqlSelectEntry(node));
				}
				while (Accept(","));
			}
			SqlWhere where = SqlWhere.MatchAll;
			if (Accept("WHERE"))
				where = new SqlWhere(ParseExpression());
			ExpectEnd();
			return new SqlQuery(new SqlSelect(distinct, (SqlSelectEntry[])entries.ToArray(typeof(SqlSelectEntry))), where);
		}

		public SqlWhere ParseCondition()
		{
			if (fToken == Token.End)
				return SqlWhere.MatchAll;
			SqlNode root = ParseExpression();
			ExpectEnd();
			return new SqlWhere(root);
		}

		private SqlNode ParseExpression()
		{
			SqlNode left = ParseAnd();
			while (Accept("OR"))
				left = new SqlOperatorNode(SqlOperator.Or, left, ParseAnd());
			return left;
		}

		private SqlNode ParseAnd()
		{
			SqlNode left = ParseNot();
			while (Accept("AND"))
				left = new SqlOperatorNode(SqlOperator.And, left, ParseNot());
			return left;
		}

		private SqlNode ParseNot()
		{
			if (Accept("NOT"))
				return new SqlOperatorNode(SqlOperator.Not, ParseNot());
			return ParseComparison();
		}

		private static readonly string[] ComparisonTexts = { "=", "<>", "!=", "<=", ">=", "<", ">", "MATCH", "LIKE", "CONTAINS" };
		private static readonly SqlOperator[] ComparisonOperators = {
			SqlOperator.EqualTo, SqlOperator.NotEqualTo, SqlOperator.NotEqualTo, SqlOperator.LessThanOrEqualTo,
			SqlOperator.GreaterThanOrEqualTo, SqlOperator.LessThan, SqlOperator.GreaterThan, SqlOperator.Match,
			SqlOperator.Match, SqlOperator.IntersectElements };

		private SqlNode ParseComparison()
		{
			SqlNode left = ParseAdditive();
			for (int i = 0; i < ComparisonTexts.Length; i++)
			{
				if (Accept(ComparisonTexts[i]))
					return new SqlOperatorNode(ComparisonOperators[i], left, ParseAdditive());
			}
			return left;
		}

		private SqlNode ParseAdditive()
		{
			SqlNode left = ParseMultiplicative();
			for (;;)
			{
				if (Accept("+"))
					left = new SqlOperatorNode(SqlOperator.Add, left, ParseMultiplicative());
				else if (Accept("-"))
					left = new SqlOperatorNode(SqlOperator.Subtract, left, ParseMultiplicative());
				else if (Accept("UNION"))
					left = new SqlOperatorNode(SqlOperator.Union, left, ParseMultiplicative());
				else
					return left;
			}
		}

		private SqlNode ParseMultiplicative()
		{
			SqlNode left = ParseUnary();
			for (;;)
			{
				if (Accept("*"))
					left = new SqlOperatorNode(SqlOperator.Multiply, left, ParseUnary());
				else if (Accept("/"))
					left = new SqlOperatorNode(SqlOperator.Divide, left, ParseUnary());
				else if (Accept("INTERSECT"))
					left = new SqlOperatorNode(SqlOperator.Intersect, left, ParseUnary());
				else
					return left;
			}
		}

		private SqlNode ParseUnary()
		{
			if (Accept("-"))
				return new SqlOperatorNode(SqlOperator.Negate, ParseUnary());
			if (Accept("+"))
				return new SqlOperatorNode(SqlOperator.UnaryPlus, ParseUnary());
			return ParsePrimary();
		}

		private SqlNode ParsePrimary()
		{
			string value = fValue;
			switch (fToken)
			{
				case Token.Text:
					Next();
					return new SqlConstantNode(value);
				case Token.Number:
					Next();
					if (value.IndexOf('.') >= 0)
						return new SqlConstantNode(Double.Parse(value, CultureInfo.InvariantCulture));
					long number = Int64.Parse(value, CultureInfo.InvariantCulture);
					return new SqlConstantNode(number >= Int32.MinValue && number <= Int32.MaxValue ? (object)(int)number : number);
				case Token.Date:
					Next();
					return new SqlConstantNode(DateTime.Parse(value, CultureInfo.InvariantCulture));
				case Token.Parameter:
					Next();
					return new SqlParameterNode(value.Length == 0 ? fNextParameter++ : Int32.Parse(value, CultureInfo.InvariantCulture));
				case Token.Name:
					Next();
					if (String.Compare(value, "TRUE", true, CultureInfo.InvariantCulture) == 0)
						return new SqlConstantNode(true);
					if (String.Compare(value, "FALSE", true, CultureInfo.InvariantCulture) == 0)
						return new SqlConstantNode(false);
					if (String.Compare(value, "NULL", true, CultureInfo.InvariantCulture) == 0)
						return new SqlConstantNode(null);
					return Field(value);
				case Token.Symbol:
					if (value == "(")
					{
						Next();
						SqlNode node = ParseExpression();
						Expect(")");
						return node;
					}
					if (value == "[")
					{
						int end = fText.IndexOf(']', fPosition);
						if (end < 0)
							throw new SqlSyntaxException("Missing ] after field name.");
						string name = fText.Substring(fPosition, end - fPosition);
						fPosition = end + 1;
						Next();
						return Field(name);
					}
					break;
			}
			throw new SqlSyntaxException(fToken == Token.End ? "The query ends too soon." : String.Format("Unexpected '{0}' at {1}.", value, fPosition));
		}

		private static SqlNode Field(string name)
		{
			// Item's fields (DottedType...) register when its class first loads.
			System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(Item).TypeHandle);
			FieldId id = FieldId.FromName(name);
			if (id == null)
				throw new SqlSyntaxException(String.Format("No field is named {0}.", name));
			return new SqlFieldNode(id);
		}

		private bool Accept(string text)
		{
			if ((fToken == Token.Symbol || fToken == Token.Name) && String.Compare(fValue, text, true, CultureInfo.InvariantCulture) == 0)
			{
				Next();
				return true;
			}
			return false;
		}

		private void Expect(string text)
		{
			if (!Accept(text))
				throw new SqlSyntaxException(String.Format("'{0}' expected at {1}.", text, fPosition));
		}

		private void ExpectEnd()
		{
			if (fToken != Token.End)
				throw new SqlSyntaxException(String.Format("Unexpected '{0}' at {1}.", fValue, fPosition));
		}

		private void Next()
		{
			while (fPosition < fText.Length && Char.IsWhiteSpace(fText[fPosition]))
				fPosition++;
			if (fPosition >= fText.Length)
			{
				fToken = Token.End;
				fValue = "";
				return;
			}

			char c = fText[fPosition];
			int start = fPosition;
			if (Char.IsLetter(c) || c == '_')
			{
				while (fPosition < fText.Length && (Char.IsLetterOrDigit(fText[fPosition]) || fText[fPosition] == '_' || fText[fPosition] == '.'))
					fPosition++;
				fToken = Token.Name;
				fValue = fText.Substring(start, fPosition - start);
			}
			else if (Char.IsDigit(c))
			{
				while (fPosition < fText.Length && (Char.IsDigit(fText[fPosition]) || fText[fPosition] == '.'))
					fPosition++;
				fToken = Token.Number;
				fValue = fText.Substring(start, fPosition - start);
			}
			else if (c == '\'')
			{
				StringBuilder text = new StringBuilder();
				for (fPosition++; ; fPosition++)
				{
					if (fPosition >= fText.Length)
						throw new SqlSyntaxException("Missing ' at the end of a text.");
					if (fText[fPosition] == '\'')
					{
						if (fPosition + 1 < fText.Length && fText[fPosition + 1] == '\'')
							fPosition++;
						else
							break;
					}
					text.Append(fText[fPosition]);
				}
				fPosition++;
				fToken = Token.Text;
				fValue = text.ToString();
			}
			else if (c == '#')
			{
				int end = fText.IndexOf('#', fPosition + 1);
				if (end < 0)
					throw new SqlSyntaxException("Missing # at the end of a date.");
				fToken = Token.Date;
				fValue = fText.Substring(fPosition + 1, end - fPosition - 1);
				fPosition = end + 1;
			}
			else if (c == '?' || c == '@')
			{
				for (fPosition++; fPosition < fText.Length && Char.IsDigit(fText[fPosition]); fPosition++)
				{
				}
				fToken = Token.Parameter;
				fValue = fText.Substring(start + 1, fPosition - start - 1);
				if (c == '@' && fValue.Length == 0)
					throw new SqlSyntaxException("A parameter number is missing after @.");
			}
			else
			{
				fPosition++;
				if (fPosition < fText.Length && ((c == '<' && (fText[fPosition] == '=' || fText[fPosition] == '>')) || ((c == '>' || c == '!') && fText[fPosition] == '=')))
					fPosition++;
				fToken = Token.Symbol;
				fValue = fText.Substring(start, fPosition - start);
			}
		}

		public static string OperatorText(SqlOperator oper)
		{
			switch (oper)
			{
				case SqlOperator.Or: return "OR";
				case SqlOperator.And: return "AND";
				case SqlOperator.EqualTo: return "=";
				case SqlOperator.NotEqualTo: return "<>";
				case SqlOperator.LessThan: return "<";
				case SqlOperator.LessThanOrEqualTo: return "<=";
				case SqlOperator.GreaterThan: return ">";
				case SqlOperator.GreaterThanOrEqualTo: return ">=";
				case SqlOperator.Match: return "MATCH";
				case SqlOperator.IntersectElements: return "CONTAINS";
				case SqlOperator.Intersect: return "INTERSECT";
				case SqlOperator.Union: return "UNION";
				case SqlOperator.Add: return "+";
				case SqlOperator.Subtract: return "-";
				case SqlOperator.Multiply: return "*";
				case SqlOperator.Divide: return "/";
				default: return oper.ToString();
			}
		}
	}

	/// <summary>
	/// How query values compare and combine.
	/// </summary>
	internal static class SqlValues
	{
		public static bool IsTrue(object value)
		{
			return value is bool && (bool)value;
		}

		public static object Apply(SqlOperator oper, object[] values)
		{
			switch (oper)
			{
				case SqlOperator.EqualTo: return Compare(values[0], values[1]) == 0;
				case SqlOperator.NotEqualTo: return Compare(values[0], values[1]) != 0;
				case SqlOperator.LessThan: return IsSet(values) && Compare(values[0], values[1]) < 0;
				case SqlOperator.LessThanOrEqualTo: return IsSet(values) && Compare(values[0], values[1]) <= 0;
				case SqlOperator.GreaterThan: return IsSet(values) && Compare(values[0], values[1]) > 0;
				case SqlOperator.GreaterThanOrEqualTo: return IsSet(values) && Compare(values[0], values[1]) >= 0;
				case SqlOperator.Match: return Match(values[0], values[1]);
				case SqlOperator.IntersectElements:
					foreach (object element in Elements(values[1]))
						if (IndexOf(Elements(values[0]), element) >= 0)
							return true;
					return false;
				case SqlOperator.Intersect:
				{
					ArrayList result = new ArrayList();
					ArrayList right = Elements(values[1]);
					foreach (object element in Elements(values[0]))
						if (IndexOf(right, element) >= 0 && IndexOf(result, element) < 0)
							result.Add(element);
					return result.ToArray();
				}
				case SqlOperator.Union:
				{
					ArrayList result = new ArrayList();
					foreach (object element in Elements(values[0]))
						if (IndexOf(result, element) < 0)
							result.Add(element);
					foreach (object element in Elements(values[1]))
						if (IndexOf(result, element) < 0)
							result.Add(element);
					return result.ToArray();
				}
				case SqlOperator.Negate:
					if (IsNull(values[0])) return null;
					return IsIntegral(values[0]) ? (object)(-Convert.ToInt64(values[0], CultureInfo.InvariantCulture)) : -Convert.ToDouble(values[0], CultureInfo.InvariantCulture);
				case SqlOperator.UnaryPlus:
					return values[0];
				case SqlOperator.Add:
				case SqlOperator.Subtract:
				case SqlOperator.Multiply:
				case SqlOperator.Divide:
					return Arithmetic(oper, values[0], values[1]);
			}
			throw new QueryTooComplexException(String.Format("Operator {0} cannot be evaluated here.", oper));
		}

		private static bool IsNull(object value)
		{
			return value == null || value is DBNull;
		}

		private static bool IsSet(object[] values)
		{
			return !IsNull(values[0]) && !IsNull(values[1]);
		}

		private static bool IsIntegral(object value)
		{
			return value is int || value is long || value is short || value is byte || value is uint || value is ushort || value is sbyte || value is Enum;
		}

		private static bool IsNumeric(object value)
		{
			return IsIntegral(value) || value is double || value is float || value is decimal || value is ulong;
		}

		private static string TextOf(object value)
		{
			DottedType pType = value as DottedType;
			return pType != null ? pType.Name : value.ToString();
		}

		/// <summary>
		/// Null equals only null and sorts first; numbers compare by value, text and dotted
		/// types by name ignoring case, anything else by its own comparison.
		/// </summary>
		public static int Compare(object left, object right)
		{
			if (IsNull(left) || IsNull(right))
				return (IsNull(left) ? 0 : 1) - (IsNull(right) ? 0 : 1);
			if (IsNumeric(left) && IsNumeric(right))
			{
				if (IsIntegral(left) && IsIntegral(right))
					return Convert.ToInt64(left, CultureInfo.InvariantCulture).CompareTo(Convert.ToInt64(right, CultureInfo.InvariantCulture));
				return Convert.ToDouble(left, CultureInfo.InvariantCulture).CompareTo(Convert.ToDouble(right, CultureInfo.InvariantCulture));
			}
			if (left is string || right is string || left is DottedType || right is DottedType)
				return String.Compare(TextOf(left), TextOf(right), StringComparison.OrdinalIgnoreCase);
			if (left.Equals(right))
				return 0;
			IComparable pComparable = left as IComparable;
			if (pComparable != null && left.GetType() == right.GetType())
				return pComparable.CompareTo(right);
			if (pComparable != null && right is IConvertible)
				return pComparable.CompareTo(Convert.ChangeType(right, left.GetType(), CultureInfo.InvariantCulture));
			throw new ArgumentException(String.Format("{0} and {1} cannot be compared.", left.GetType(), right.GetType()));
		}

		/// <summary>
		/// Pattern match ignoring case: * stands for any run of characters, ? for one.
		/// </summary>
		public static bool Match(object value, object pattern)
		{
			if (IsNull(value) || IsNull(pattern))
				return false;
			return Match(TextOf(value).ToUpperInvariant(), 0, TextOf(pattern).ToUpperInvariant(), 0);
		}

		private static bool Match(string text, int t, string pattern, int p)
		{
			for (; p < pattern.Length; p++, t++)
			{
				if (pattern[p] == '*')
				{
					for (int rest = t; rest <= text.Length; rest++)
						if (Match(text, rest, pattern, p + 1))
							return true;
					return false;
				}
				if (t >= text.Length || (pattern[p] != '?' && pattern[p] != text[t]))
					return false;
			}
			return t == text.Length;
		}

		private static ArrayList Elements(object value)
		{
			ArrayList elements = new ArrayList();
			if (IsNull(value))
				return elements;
			if (value is Array)
			{
				foreach (object element in (Array)value)
					elements.Add(element is Link ? ((Link)element).ItemId : element);
			}
			else
			{
				elements.Add(value);
			}
			return elements;
		}

		private static int IndexOf(ArrayList elements, object value)
		{
			for (int i = 0; i < elements.Count; i++)
				if (Compare(elements[i], value) == 0)
					return i;
			return -1;
		}

		private static object Arithmetic(SqlOperator oper, object left, object right)
		{
			if (IsNull(left) || IsNull(right))
				return null;
			if (oper == SqlOperator.Add && (left is string || right is string))
				return TextOf(left) + TextOf(right);
			if (IsIntegral(left) && IsIntegral(right) && oper != SqlOperator.Divide)
			{
				long a = Convert.ToInt64(left, CultureInfo.InvariantCulture), b = Convert.ToInt64(right, CultureInfo.InvariantCulture);
				return oper == SqlOperator.Add ? a + b : oper == SqlOperator.Subtract ? a - b : a * b;
			}
			double x = Convert.ToDouble(left, CultureInfo.InvariantCulture), y = Convert.ToDouble(right, CultureInfo.InvariantCulture);
			switch (oper)
			{
				case SqlOperator.Add: return x + y;
				case SqlOperator.Subtract: return x - y;
				case SqlOperator.Multiply: return x * y;
				default: return x / y;
			}
		}
	}

	#endregion
}
