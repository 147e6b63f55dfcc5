// Stand-in: see Program.cs. Runs a <Command><Procedure Name/><Parameter Name Type Value/>...</Command> document by the
// procedure name's convention p_AREA_OBJECT_ACTION against tables held in memory; not the real database's procedures.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

namespace BrivoRixRemoteConnection
{
    public class ProcedureException : Exception
    {
        public string Detail;
        public ProcedureException(string procedure, string detail, string message) : base(message) { Detail = detail; }
    }

    /// <summary>A procedure's answer in the three forms the service returns.</summary>
    public class Result
    {
        public DataSet Tables = new DataSet("NewDataSet");
        public object Scalar;
        public string Xml;
    }

    public class Procedures
    {
        static readonly string[] Writes = { "insert", "add", "update", "set", "save", "create", "delete", "remove", "link" };
        static readonly string[] Reads = { "get", "select", "search", "list", "view", "find", "load" };

        readonly DataSet store = new DataSet("Store");
        // Each object's tables, in the order first stored; the first names the key column (TABLE + "ID").
        readonly Dictionary<string, List<string>> objects = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, int> lastKeys = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, Dictionary<string, string>> userFields = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        public static string ProcedureName(string command)
        {
            var doc = new XmlDocument();
            doc.LoadXml(command);
            return ((XmlElement)doc.SelectSingleNode("/Command/Procedure")).GetAttribute("Name");
        }

        public Result Run(string command)
        {
            var doc = new XmlDocument();
            doc.LoadXml(command);
            string name = ((XmlElement)doc.SelectSingleNode("/Command/Procedure")).GetAttribute("Name");
            var parameters = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            foreach (XmlElement parameter in doc.SelectNodes("/Command/Parameter"))
                parameters[parameter.GetAttribute("Name").TrimStart('@')] = Value(parameter.GetAttribute("Type"), parameter.GetAttribute("Value"));

            var result = new Result();
            string call = name + "(" + string.Join(", ", parameters.Select(p => "@" + p.Key + "=" + Shorten(p.Value))) + ")";
            try { Execute(name, parameters, result); }
            catch (Exception ex)
            {
                Console.WriteLine("{0} -> fault: {1}", call, ex.Message);
                throw;
            }
            result.Tables.AcceptChanges();
            string returned = result.Scalar == null ? "" : ", value " + Shorten(result.Scalar);
            if (result.Scalar == null && result.Tables.Tables.Count > 0 && result.Tables.Tables[0].Rows.Count > 0)
                result.Scalar = result.Tables.Tables[0].Rows[0][0];
            if (result.Scalar is DBNull) result.Scalar = null;
            if (result.Tables.Tables.Count == 0 && result.Scalar != null)
            {
                DataTable value = result.Tables.Tables.Add("Result");
                value.Columns.Add("Value", result.Scalar.GetType());
                value.Rows.Add(result.Scalar);
            }
            result.Xml = Xml(result.Tables);

            string answer = result.Tables.Tables.Count == 0 ? "empty"
                : string.Join(", ", result.Tables.Tables.Cast<DataTable>().Select(t => t.TableName + " " + t.Rows.Count + " rows"));
            Console.WriteLine("{0} -> {1}{2}", call, answer, returned);
            return result;
        }

        void Execute(string name, Dictionary<string, object> p, Result r)
        {
            string lower = name.ToLowerInvariant();
            if (lower.Contains("xp_dongle") || lower.Contains("licence") || lower.Contains("license")
                || (lower.EndsWith("sp_help") && Text(Param(p, "objname")).ToLowerInvariant().Contains("dongle")))
                throw new ProcedureException(name, "licence", "Licence and dongle checks are refused by the stand-in: no licence is held.");

            string[] parts = name.Trim('[', ']').Split('_');
            string action = parts.Length >= 3 ? parts[parts.Length - 1].ToLowerInvariant() : "";
            string obj = parts.Length >= 4 ? string.Join("_", parts, 2, parts.Length - 3) : parts.Length == 3 ? parts[1] : name;
            string xml = p.ContainsKey("XML") ? Text(p["XML"]) : null;

            if (obj.StartsWith("userfield", StringComparison.OrdinalIgnoreCase) && (action == "get" || action == "update") && UserFields(obj, action, p, xml, r))
                return;
            if ((action == "insert" || action == "update") && xml != null) r.Scalar = Store(obj, ReadDataSet(xml));
            else if (action == "delete" && xml != null) Remove(obj, Int(ReadDataSet(xml).Tables[0].Rows[0], KeyColumn(obj)));
            else if (action == "deletebyid") Remove(obj, Int(Param(p, "id")));
            else if (action == "getbyid") GetById(obj, Int(Param(p, "id")), r.Tables);
            else if (action == "search") r.Tables.Tables.Add(Search(obj, p));
            else if (action == "export") r.Tables.Tables.Add(Filter(obj, Param(p, "ID") == null ? 0 : Int(Param(p, "ID"))));
            else if (action == "import") r.Tables.Tables.Add(Import(obj, xml));
            else if (xml != null) r.Scalar = Store(obj, ReadDataSet(xml));
            else if (Writes.Any(w => action.StartsWith(w))) WriteRow(obj, action, p);
            else if (Reads.Any(w => action.StartsWith(w))) r.Tables.Tables.Add(Select(obj, p));
        }

        // ---- records kept by key (insert, update, delete, getbyid, search, export, import) ----

        List<string> TablesOf(string obj)
        {
            List<string> tables;
            return objects.TryGetValue(obj, out tables) ? tables : new List<string>();
        }

        string KeyColumn(string obj)
        {
            List<string> tables = TablesOf(obj);
            return (tables.Count > 0 ? tables[0] : obj) + "ID";
        }

        DataTable StoreTable(string obj, string name)
        {
            DataTable table = store.Tables[name];
            if (table == null) table = store.Tables.Add(name);
            List<string> tables;
            if (!objects.TryGetValue(obj, out tables)) objects[obj] = tables = new List<string>();
            if (!tables.Contains(table.TableName, StringComparer.OrdinalIgnoreCase)) tables.Add(table.TableName);
            return table;
        }

        void AddRow(string obj, string name, IDictionary<string, object> values)
        {
            DataTable table = StoreTable(obj, name);
            foreach (string column in values.Keys)
                if (!table.Columns.Contains(column)) table.Columns.Add(column, values[column] is byte[] ? typeof(byte[]) : typeof(string));
            DataRow row = table.NewRow();
            foreach (KeyValuePair<string, object> value in values)
                row[value.Key] = value.Value == null ? DBNull.Value : value.Value is byte[] ? value.Value : Text(value.Value);
            table.Rows.Add(row);
        }

        /// <summary>Stores a record: its first table's row keeps a key > 0 or gets the next one; every row carries the key.</summary>
        int Store(string obj, DataSet record)
        {
            if (record.Tables.Count == 0 || record.Tables[0].Rows.Count == 0)
                throw new ProcedureException(obj, "no record", "The @XML holds no record.");
            DataTable first = record.Tables[0];
            string keyColumn = first.TableName + "ID";
            int key = first.Columns.Contains(keyColumn) ? Int(first.Rows[0], keyColumn) : 0;
            int last;
            lastKeys.TryGetValue(first.TableName, out last);
            if (key <= 0) key = last + 1;
            lastKeys[first.TableName] = Math.Max(key, last);
            StoreTable(obj, first.TableName);
            Remove(obj, key);
            foreach (DataTable table in record.Tables)
                foreach (DataRow row in table.Rows)
                {
                    var values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    foreach (DataColumn column in table.Columns) values[column.ColumnName] = row[column];
                    values[keyColumn] = key;
                    AddRow(obj, table.TableName, values);
                }
            return key;
        }

        void Remove(string obj, int key)
        {
            string keyColumn = KeyColumn(obj);
            foreach (string name in TablesOf(obj))
            {
                DataTable table = store.Tables[name];
                if (!table.Columns.Contains(keyColumn)) continue;
                foreach (DataRow row in table.Select().Where(row => Int(row, keyColumn) == key))
                    table.Rows.Remove(row);
            }
        }

        /// <summary>The rows of one of the object's tables with the given key (all rows for key 0 when all is set).</summary>
        DataTable Rows(string obj, string name, int key, bool all)
        {
            string keyColumn = KeyColumn(obj);
            DataTable table = store.Tables[name], rows = table.Clone();
            foreach (DataRow row in table.Rows)
                if ((all && key == 0) || (table.Columns.Contains(keyColumn) && key != 0 && Int(row, keyColumn) == key))
                    rows.ImportRow(row);
            return rows;
        }

        DataTable Filter(string obj, int key)
        {
            List<string> tables = TablesOf(obj);
            return tables.Count == 0 ? new DataTable(obj) : Rows(obj, tables[0], key, true);
        }

        void GetById(string obj, int key, DataSet result)
        {
            foreach (string name in TablesOf(obj))
            {
                DataTable rows = Rows(obj, name, key, false);
                result.Tables.Add(rows);
                DataTable meta = result.Tables.Add(name + "_Meta");
                meta.Columns.Add("ColumnName");
                meta.Columns.Add("Default");
                foreach (DataColumn column in rows.Columns) meta.Rows.Add(column.ColumnName, "");
            }
        }

        DataTable Search(string obj, Dictionary<string, object> p)
        {
            DataTable all = Filter(obj, Int(Param(p, "id"))), rows = all.Clone();
            int limit = Int(Param(p, "rows"));
            object pattern = Param(p, "name");
            foreach (DataRow row in all.Rows)
            {
                if (limit > 0 && rows.Rows.Count >= limit) break;
                if (pattern == null || NameMatches(row, Text(pattern))) rows.ImportRow(row);
            }
            return rows;
        }

        static bool NameLike(DataColumn column)
        {
            string name = column.ColumnName.ToLowerInvariant();
            return column.DataType == typeof(string) && !name.EndsWith("id") && (name.Contains("name") || name.Contains("code"));
        }

        static bool NameMatches(DataRow row, string pattern)
        {
            if (pattern.Trim('*') == "") return true;
            var regex = new Regex("^" + Regex.Escape(pattern).Replace("\\*", ".*") + "$", RegexOptions.IgnoreCase);
            return row.Table.Columns.Cast<DataColumn>().Any(c => NameLike(c) && regex.IsMatch(Text(row[c])));
        }

        /// <summary>Stores each record of &lt;Import&gt;&lt;TABLE&gt;...&lt;/TABLE&gt;...&lt;/Import&gt;: status 0, or 2 when one with the same key or name is stored.</summary>
        DataTable Import(string obj, string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            int status = 0;
            var messages = new List<string>();
            foreach (XmlElement element in doc.DocumentElement.ChildNodes.OfType<XmlElement>())
            {
                var record = new DataSet();
                DataTable table = record.Tables.Add(element.LocalName);
                DataRow row = table.NewRow();
                foreach (XmlElement field in element.ChildNodes.OfType<XmlElement>())
                {
                    table.Columns.Add(field.LocalName);
                    row[field.LocalName] = field.InnerText;
                }
                table.Rows.Add(row);
                DataRow stored = Duplicate(obj, row);
                if (stored != null)
                {
                    status = 2;
                    messages.Add(element.LocalName + " " + element.InnerText.Trim() + " is already stored");
                    continue;
                }
                Store(obj, record);
                messages.Add(element.LocalName + " stored");
            }
            DataTable result = new DataTable("Result");
            result.Columns.Add("Status", typeof(int));
            result.Columns.Add("Message");
            result.Rows.Add(status, string.Join("; ", messages));
            return result;
        }

        DataRow Duplicate(string obj, DataRow record)
        {
            DataTable table = store.Tables[record.Table.TableName];
            if (table == null) return null;
            string keyColumn = record.Table.TableName + "ID";
            int key = record.Table.Columns.Contains(keyColumn) ? Int(record, keyColumn) : 0;
            foreach (DataRow row in table.Rows)
            {
                if (key > 0 && table.Columns.Contains(keyColumn) && Int(row, keyColumn) == key) return row;
                foreach (DataColumn column in record.Table.Columns)
                    if (NameLike(column) && table.Columns.Contains(column.ColumnName) && Text(record[column]) != ""
                        && string.Equals(Text(record[column]), Text(row[column.ColumnName]), StringComparison.OrdinalIgnoreCase))
                        return row;
            }
            return null;
        }

        // ---- every other procedure: one row of its parameters in a table named by OBJECT ----

        DataTable Select(string obj, Dictionary<string, object> p)
        {
            List<string> tables = TablesOf(obj);
            DataTable table = store.Tables[tables.Count > 0 ? tables[0] : obj];
            if (table == null) return new DataTable(obj);
            DataTable rows = table.Clone();
            foreach (DataRow row in table.Rows)
                if (Matches(row, p, p.Keys)) rows.ImportRow(row);
            return rows;
        }

        void WriteRow(string obj, string action, Dictionary<string, object> p)
        {
            var values = p.Where(v => !v.Key.Equals("UserName", StringComparison.OrdinalIgnoreCase)).ToDictionary(v => v.Key, v => v.Value, StringComparer.OrdinalIgnoreCase);
            List<string> tables = TablesOf(obj);
            string name = tables.Count > 0 ? tables[0] : obj;
            bool delete = action.StartsWith("delete") || action.StartsWith("remove");
            // A delete removes the rows that equal its parameters; any other write replaces the rows equal on its ...ID parameters.
            List<string> keys = delete ? values.Keys.ToList() : values.Keys.Where(k => k.EndsWith("id", StringComparison.OrdinalIgnoreCase)).ToList();
            DataTable table = store.Tables[name];
            if (table != null && keys.Count > 0)
                foreach (DataRow row in table.Select().Where(row => Matches(row, values, keys)))
                    table.Rows.Remove(row);
            if (!delete) AddRow(obj, name, values);
        }

        static bool Matches(DataRow row, IDictionary<string, object> p, IEnumerable<string> keys)
        {
            foreach (string key in keys)
                if (!key.Equals("UserName", StringComparison.OrdinalIgnoreCase) && row.Table.Columns.Contains(key)
                    && !string.Equals(Text(row[key]), Text(p[key]), StringComparison.OrdinalIgnoreCase))
                    return false;
            return true;
        }

        // ---- BaseBusinessObject's user-defined fields: one wide row per object (set-up) and per object and ID (data) ----

        bool UserFields(string obj, string action, Dictionary<string, object> p, string xml, Result r)
        {
            bool data = obj.Equals("userfield_data", StringComparison.OrdinalIgnoreCase);
            if (!data && !obj.Equals("userfield", StringComparison.OrdinalIgnoreCase)) return false;
            string setupKey = Text(Param(p, "SystemObjectName")), dataKey = setupKey + "¦" + Text(Param(p, "ID"));
            if (action == "update")
            {
                DataTable wide = ReadDataSet(xml).Tables[0];
                userFields[data ? dataKey : setupKey] = wide.Columns.Cast<DataColumn>().ToDictionary(c => c.ColumnName, c => Text(wide.Rows[0][c]));
                return true;
            }
            DataTable table = r.Tables.Tables.Add(data ? "UserFieldData" : "UserFieldInfo");
            Dictionary<string, string> setup, values;
            if (!userFields.TryGetValue(setupKey, out setup) || (data && !userFields.TryGetValue(dataKey, out values))) return true;
            var row = new Dictionary<string, string>(setup);
            if (data) foreach (KeyValuePair<string, string> value in userFields[dataKey]) row[value.Key] = value.Value;
            foreach (string column in row.Keys) table.Columns.Add(column);
            table.Rows.Add(row.Values.Cast<object>().ToArray());
            return true;
        }

        // ---- values ----

        static object Param(Dictionary<string, object> p, string name)
        {
            object value;
            return p.TryGetValue(name, out value) ? value : null;
        }

        static object Value(string type, string value)
        {
            switch (type)
            {
                case "Boolean": return value == "1" || value.Equals("true", StringComparison.OrdinalIgnoreCase);
                case "Date": return DateTime.Parse(value);          // the client writes the current culture's format
                case "GUID": return new Guid(value);
                case "Integer": return int.Parse(value, CultureInfo.InvariantCulture);
                case "Double": return double.Parse(value);         // likewise the current culture's
                case "ByteArray": return Convert.FromBase64String(value);
                default: return value;
            }
        }

        static string Text(object value)
        {
            if (value == null || value is DBNull) return "";
            if (value is byte[]) return Convert.ToBase64String((byte[])value);
            if (value is DateTime) return ((DateTime)value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            var formattable = value as IFormattable;
            return formattable != null ? formattable.ToString(null, CultureInfo.InvariantCulture) : value.ToString();
        }

        static int Int(object value)
        {
            double number;
            return double.TryParse(Text(value), NumberStyles.Any, CultureInfo.InvariantCulture, out number) ? (int)number : 0;
        }

        static int Int(DataRow row, string column)
        {
            return row.Table.Columns.Contains(column) ? Int(row[column]) : 0;
        }

        static string Shorten(object value)
        {
            string text = value is byte[] ? "<" + ((byte[])value).Length + " bytes>" : Regex.Replace(Text(value), @"\s+", " ");
            return text.Length > 80 ? text.Substring(0, 77) + "..." : text;
        }

        static DataSet ReadDataSet(string xml)
        {
            var record = new DataSet();
            record.ReadXml(new StringReader(xml), XmlReadMode.InferSchema);
            return record;
        }

        /// <summary>The result's rows as &lt;root&gt;&lt;TABLE&gt;&lt;COLUMN&gt;value...&lt;/TABLE&gt;...&lt;/root&gt; (_Meta tables left out).</summary>
        static string Xml(DataSet result)
        {
            var text = new StringBuilder();
            using (XmlWriter w = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                w.WriteStartElement("root");
                foreach (DataTable table in result.Tables)
                    if (!table.TableName.EndsWith("_Meta"))
                        foreach (DataRow row in table.Rows)
                        {
                            w.WriteStartElement(table.TableName);
                            foreach (DataColumn column in table.Columns)
                                if (!(row[column] is DBNull)) w.WriteElementString(column.ColumnName, Text(row[column]));
                            w.WriteEndElement();
                        }
                w.WriteEndElement();
            }
            return text.ToString();
        }
    }
}
