// Stand-in for the maker's SPIDBLib, which is not available: only the SPIAdoNet helpers this
// project calls (row listings for the trace, UTC normalisation, row copy and the check that a
// modified row really changed).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;
using SPIStdBaseLib;

namespace SPIDBLib
{
    public static class SPIAdoNet
    {
        // Every table of the data set with every row; showRowState adds each row's state.
        public static string DisplayDatasetRows(DataSet ds, bool showRowState)
        {
            if (ds == null) return "DataSet is Nothing";
            var sb = new StringBuilder();
            sb.AppendFormat("DataSet {0}: {1} tables", ds.DataSetName, ds.Tables.Count);
            foreach (DataTable table in ds.Tables)
            {
                sb.AppendLine().AppendFormat("Table {0}: {1} rows", table.TableName, table.Rows.Count);
                for (int i = 0; i < table.Rows.Count; i++)
                {
                    DataRow row = table.Rows[i];
                    sb.AppendLine().Append("  [").Append(i).Append("] ");
                    if (showRowState) sb.Append(row.RowState).Append(": ");
                    sb.Append(DisplayRow(table, row));
                }
            }
            return sb.ToString();
        }

        // "Column=value, ..." for every column of the table.
        public static string DisplayRow(DataTable table, DataRow row)
        {
            if (row == null) return "DataRow is Nothing";
            if (table == null) table = row.Table;
            var sb = new StringBuilder();
            foreach (DataColumn col in table.Columns)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.Append(col.ColumnName).Append('=').Append(FormatValue(ReadValue(row, col.ColumnName)));
            }
            return sb.ToString();
        }

        // Gives every DateTime value the kind Utc: local times are converted, unspecified ones are
        // taken as UTC already (the code stores DateTime.UtcNow). The columns' DateTimeMode stays as
        // it is, so copies keep the schema of the dataset they came from and merge back into it.
        // Rows that were unchanged stay unchanged. (In the default mode UnspecifiedLocal, Mono keeps
        // the kind Unspecified.)
        public static void ForceAllUTCTimes(DataSet ds)
        {
            if (ds == null) return;
            foreach (DataTable table in ds.Tables)
            {
                var cols = new List<DataColumn>();
                foreach (DataColumn col in table.Columns)
                {
                    if (col.DataType != typeof(DateTime) || col.Expression.Length > 0) continue;
                    cols.Add(col);
                }
                if (cols.Count == 0) continue;
                foreach (DataRow row in table.Rows)
                {
                    if (row.RowState == DataRowState.Deleted) continue;
                    bool wasUnchanged = row.RowState == DataRowState.Unchanged;
                    bool changed = false;
                    foreach (DataColumn col in cols)
                    {
                        object v = row[col];
                        if (!(v is DateTime)) continue;
                        var d = (DateTime)v;
                        if (d.Kind == DateTimeKind.Utc) continue;
                        bool ro = col.ReadOnly;
                        col.ReadOnly = false;
                        row[col] = d.Kind == DateTimeKind.Local ? d.ToUniversalTime() : DateTime.SpecifyKind(d, DateTimeKind.Utc);
                        col.ReadOnly = ro;
                        changed = true;
                    }
                    if (changed && wasUnchanged) row.AcceptChanges();
                }
            }
        }

        // Copies every column value of source (a row of table) to the column of the same name in dest.
        public static void CopyDataRow(DataTable table, DataRow source, DataRow dest)
        {
            if (source == null) throw new ArgumentNullException(nameof(source));
            if (dest == null) throw new ArgumentNullException(nameof(dest));
            if (table == null) table = source.Table;
            foreach (DataColumn col in table.Columns)
            {
                DataColumn destCol = dest.Table.Columns[col.ColumnName];
                if (destCol == null || destCol.Expression.Length > 0) continue;
                object v = ReadValue(source, col.ColumnName);
                if (destCol.ReadOnly && dest.RowState != DataRowState.Detached)
                {
                    destCol.ReadOnly = false;
                    dest[destCol] = v;
                    destCol.ReadOnly = true;
                }
                else
                {
                    dest[destCol] = v;
                }
            }
        }

        // A Modified row whose current values all equal its original ones is accepted, so its
        // RowState is Unchanged again. Returns True when the row still has changes.
        public static bool VerifyRowChanged(SPIBase spi, DataTable table, DataRow row)
        {
            if (row == null) return false;
            if (row.RowState != DataRowState.Modified) return row.RowState != DataRowState.Unchanged;
            if (table == null) table = row.Table;
            var changed = new StringBuilder();
            foreach (DataColumn col in table.Columns)
            {
                if (col.Expression.Length > 0) continue;
                object cur = row[col, DataRowVersion.Current];
                object org = row[col, DataRowVersion.Original];
                if (!SameValue(cur, org))
                {
                    if (changed.Length > 0) changed.Append(", ");
                    changed.Append(col.ColumnName).Append(": ").Append(FormatValue(org)).Append(" -> ").Append(FormatValue(cur));
                }
            }
            bool log = spi != null && spi.cSPILog.LogIsActive;
            if (changed.Length == 0)
            {
                row.AcceptChanges();
                if (log) spi.cSPILog.InsertMsg("VerifyRowChanged " + table.TableName + ": no value changed, row accepted");
                return false;
            }
            if (log) spi.cSPILog.InsertMsg("VerifyRowChanged " + table.TableName + ": " + changed);
            return true;
        }

        // A deleted row only has its original values.
        private static object ReadValue(DataRow row, string column)
        {
            if (row.RowState != DataRowState.Deleted) return row[column];
            return row.HasVersion(DataRowVersion.Original) ? row[column, DataRowVersion.Original] : DBNull.Value;
        }

        private static bool SameValue(object a, object b)
        {
            if (a is byte[] && b is byte[]) return StructuralComparisons.StructuralEqualityComparer.Equals(a, b);
            return Equals(a, b);
        }

        private static string FormatValue(object v)
        {
            if (v == null || v is DBNull) return "<null>";
            if (v is DateTime) return ((DateTime)v).ToString("o");
            var bytes = v as byte[];
            if (bytes != null) return "byte[" + bytes.Length + "]";
            return Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
