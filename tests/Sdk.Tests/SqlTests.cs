using System;
using System.Collections;
using Garviria.Data;
using Garviria.PlugIn;
using Xunit;

namespace Sdk.Tests
{
	public class SqlTests
	{
		private static readonly FieldId Size = FieldId.Register(new DottedType("Item.Test"), "SqlSize", typeof(int));
		private static readonly FieldId Title = FieldId.Register(new DottedType("Item.Test"), "SqlTitle", typeof(string));

		private static Row NoteRow(string dottedType, int size, string title)
		{
			Row row = new Row();
			row[Item.FieldDottedType] = new DottedType(dottedType);
			row[Size] = size;
			row[Title] = title;
			return row;
		}

		[Fact]
		public void Query_ParsesSelectAndWhere()
		{
			SqlQuery query = SqlQuery.Parse("SELECT DISTINCT SqlTitle, [SqlSize] * 2 WHERE SqlSize > 3 OR NOT SqlTitle = 'it''s' AND SqlSize < ?");
			Assert.True(query.Select.Distinct);
			Assert.Same(Title, query.Select.Entries[0].FieldId);
			Assert.Null(query.Select.Entries[0].ExpressionRoot);
			Assert.NotNull(query.Select.Entries[1].ExpressionRoot);
			// AND binds tighter than OR
			Assert.Equal(SqlOperator.Or, ((SqlOperatorNode)query.Where.Root).Operator);
			string text = "SELECT DISTINCT [SqlTitle], [SqlSize] * 2 WHERE ([SqlSize] > 3) OR (NOT ([SqlTitle] = 'it''s') AND ([SqlSize] < @0))";
			Assert.Equal(text, query.ToString());
			Assert.Equal(text, SqlQuery.Parse(text).ToString());
			Assert.True(SqlQuery.Parse("SELECT *").Where.IsMatchAll);

			Assert.Throws<SqlSyntaxException>(() => SqlQuery.Parse("SELECT NoSuchFieldAnywhere"));
			Assert.Throws<SqlSyntaxException>(() => SqlWhere.Parse("SqlSize = 'open"));
			Assert.Throws<SqlSyntaxException>(() => SqlWhere.Parse("SqlSize = 1 SqlSize"));
		}

		[Fact]
		public void Where_EvaluatesAgainstRows()
		{
			Row note = NoteRow("Item.Note.Daily", 5, "Shopping list");
			Assert.True(SqlWhere.Parse("DottedType = 'item.note.daily' AND SqlSize >= 5").Evaluate(note, null));
			Assert.True(SqlWhere.Parse("DottedType MATCH 'Item.Note.*' AND SqlTitle MATCH '*LIST'").Evaluate(note, null));
			Assert.False(SqlWhere.Parse("DottedType MATCH 'Item.Task*'").Evaluate(note, null));
			Assert.True(SqlWhere.Parse("SqlSize = ? + @0 - 1").Evaluate(note, new object[] { 3 }));
			Assert.False(SqlWhere.Parse("SqlSize < 2.5 OR SqlTitle = NULL").Evaluate(note, null));
			Assert.False(SqlWhere.MatchNone.Evaluate(note, null));
			Assert.True(SqlWhere.MatchAll.Evaluate(note, null));
			Assert.Throws<ArgumentException>(() => SqlWhere.Parse("SqlSize = ?").Evaluate(note, null));

			Row linked = new Row();
			linked[Item.FieldActiveAncestors] = new object[] { "a", "b" };
			Assert.True(SqlWhere.Parse("ActiveAncestors CONTAINS 'B'").Evaluate(linked, null));
			Assert.False(SqlWhere.Parse("ActiveAncestors CONTAINS 'c'").Evaluate(linked, null));
		}

		[Fact]
		public void Where_CallbackSeesFieldsAndSqlConstants()
		{
			ArrayList calls = new ArrayList();
			SqlEvaluateOperatorCallback callback = delegate (SqlOperator oper, Type nodeType, object[] operands)
			{
				calls.Add(oper);
				if (oper == SqlOperator.Equals)
				{
					Assert.Same(Item.FieldDottedType, operands[0]);
					Assert.Equal("'Item.Note'", operands[1].ToString());
					Assert.Equal(typeof(bool), nodeType);
				}
				return oper == SqlOperator.And ? operands[0] + " & " + operands[1] : "x";
			};
			object result = Internal.SqlWhere_Evaluate(SqlWhere.Parse("DottedType = 'Item.Note' AND SqlSize > ?"), callback, new object[] { 4 });
			Assert.Equal("x & x", result);
			Assert.Equal(new object[] { SqlOperator.EqualTo, SqlOperator.GreaterThan, SqlOperator.And }, calls.ToArray());
		}

		[Fact]
		public void QueryWithParameters_SelectsFieldsOfMatchingRows()
		{
			SqlQueryWithParameters query = new SqlQueryWithParameters(SqlQuery.Parse("SELECT SqlTitle WHERE SqlSize = ?"), new object[] { 5 });
			Row selected = query.Select(NoteRow("Item.Note", 5, "five"));
			Assert.Equal(new FieldId[] { Title }, selected.FieldIds);
			Assert.Null(query.Select(NoteRow("Item.Note", 6, "six")));
			Assert.Throws<QueryTooComplexException>(() => new SqlQueryWithParameters(SqlQuery.Parse("SELECT SqlSize + 1"), null).Select(NoteRow("Item.Note", 1, "")));
		}
	}
}
