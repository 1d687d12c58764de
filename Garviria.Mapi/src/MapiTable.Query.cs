using System;
using System.Collections;
using System.Text;
using Garviria.Data;

namespace Garviria.Mapi
{
	public sealed partial class MapiTable
	{
		/// <summary>
		/// A table of the MAPI object owner (null for session and profile tables, which have no
		/// named properties).
		/// </summary>
		internal MapiTable(IMAPITable pIMAPITable, IMAPIProp pIMAPIPropOwner, uint ulUnicodeFlag)
			: base(pIMAPITable, ulUnicodeFlag)
		{
			m_pIMAPIPropOwner = pIMAPIPropOwner;
		}

		/// <summary>
		/// The rows that meet the query's condition, with the selected fields (SELECT * gives the
		/// table's columns). The condition goes to the table as a MAPI restriction; the arguments
		/// are the query's parameters.
		/// </summary>
		public unsafe RowCollection Query(SqlQuery query, params object[] arguments)
		{
			if (m_pThread.InvokeRequired)
				return (RowCollection)m_pThread.Invoke(new QueryDelegate(Query), new object[] { query, arguments });

			CMhBuffer buffer = new CMhBuffer();
			_SPropTagArray* pTableColumns = null;
			_SRowSet* pRows = null;
			try
			{
				ColumnMap whereFields = MapiSqlTranslator.GetFields(query.Where, arguments);
				FieldMap pFieldMap;
				_SPropTagArray* pColumns;

				if (query.Select.IsAllFields)
				{
					CheckResult(m_pIMAPITable.QueryColumns(0, &pTableColumns), "IMAPITable::QueryColumns");
					pFieldMap = new FieldMap(pTableColumns, m_pIMAPIPropOwner, m_ulUnicodeFlag);
					pFieldMap.AddFields(whereFields, m_pIMAPIPropOwner);
					pColumns = pTableColumns;
				}
				else
				{
					ColumnMap select = new ColumnMap();
					foreach (SqlSelectEntry entry in query.Select.Entries)
					{
						if (entry.ExpressionRoot != null)
							throw new QueryTooComplexException("Expressions not supported in SELECT clause.");
						select.Add(entry.FieldId);
					}
					ColumnMap fields = new ColumnMap(select.ToArray());
					foreach (FieldId fieldId in whereFields)
						fields.Add(fieldId);
					pFieldMap = new FieldMap(fields, m_pIMAPIPropOwner, m_ulUnicodeFlag);
					pColumns = pFieldMap.ColumnMapToSPropTagArray(select, &buffer);
				}

				CheckResult(m_pIMAPITable.SetColumns(pColumns, 0), "IMAPITable::SetColumns");
				CheckResult(m_pIMAPITable.Restrict(MapiSqlTranslator.Translate(&buffer, pFieldMap, query.Where, arguments), 0), "IMAPITable::Restrict");
				CheckResult(m_pIMAPITable.SeekRow(0, 0, null), "IMAPITable::SeekRow");

				RowCollection rows = new RowCollection();
				Hashtable seen = query.Select.Distinct ? new Hashtable() : null;
				for (;;)
				{
					CheckResult(m_pIMAPITable.QueryRows(100, 0, &pRows), "IMAPITable::QueryRows");
					if (pRows->cRows == 0)
						break;

					_SRow* pRow = &pRows->aRow;
					for (uint i = 0; i < pRows->cRows; i++, pRow++)
					{
						Row row = pFieldMap.SPropValuesToRow(pRow->cValues, pRow->lpProps, false);
						if (seen != null)
						{
							string key = RowKey(row);
							if (seen.Contains(key))
								continue;
							seen.Add(key, null);
						}
						rows.Add(row);
					}
					FreeRows(pRows);
					pRows = null;
				}
				return rows;
			}
			finally
			{
				if (pRows != null)
					FreeRows(pRows);
				Mapi32.MAPIFreeBuffer(pTableColumns);
				buffer.Free();
			}
		}

		private static unsafe void FreeRows(_SRowSet* pRows)
		{
			_SRow* pRow = &pRows->aRow;
			for (uint i = 0; i < pRows->cRows; i++)
				Mapi32.MAPIFreeBuffer(pRow[i].lpProps);
			Mapi32.MAPIFreeBuffer(pRows);
		}

		/// <summary>The values of a row as text, so DISTINCT can drop rows seen before.</summary>
		private static string RowKey(Row row)
		{
			StringBuilder key = new StringBuilder();
			foreach (FieldId fieldId in row.FieldIds)
			{
				object value = row[fieldId];
				key.Append(fieldId.Name).Append('=');
				if (value is byte[])
					key.Append(BitConverter.ToString((byte[])value));
				else if (value is Array)
					foreach (object element in (Array)value)
						key.Append(element).Append(',');
				else
					key.Append(value);
				key.Append('\u0001');
			}
			return key.ToString();
		}
	}

	internal partial class FieldMap
	{
		/// <summary>Maps further fields, as the ColumnMap constructor does.</summary>
		internal void AddFields(ColumnMap pColumnMap, IMAPIProp pIMAPIProp)
		{
			Construct(pColumnMap, pIMAPIProp, m_ulUnicodeFlag);
		}
	}
}
