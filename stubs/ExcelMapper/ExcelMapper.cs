// Stand-in for the ExcelMapper library (ExcelImporter, ExcelClassMap<T>, ExcelSheet), which is not
// served here. Only the members that 021 (LANNONOR.ImportCWOps) calls; the reading of the workbook
// is handed on to the served ExcelDataReader package.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq.Expressions;
using System.Reflection;
using ExcelDataReader;

namespace ExcelMapper
{
    /// <summary>
    /// Reads sheet rows into objects through ExcelDataReader: a registered class map gives each
    /// property a column, ReadSheet moves to the next sheet, and ReadRows skips past HeadingIndex
    /// and builds one object per row.
    /// </summary>
    public class ExcelImporter : IDisposable
    {
        private bool _sheetRead;

        public ExcelImporter(Stream stream)
        {
            Reader = ExcelReaderFactory.CreateReader(stream);
            Configuration = new ExcelImporterConfiguration();
        }

        internal IExcelDataReader Reader { get; }
        public ExcelImporterConfiguration Configuration { get; }

        /// <summary>Moves to the next sheet of the workbook (the first one on the first call).</summary>
        public ExcelSheet ReadSheet()
        {
            if (_sheetRead && !Reader.NextResult())
                throw new InvalidOperationException("The workbook has no more sheets.");
            _sheetRead = true;
            return new ExcelSheet(this);
        }

        public void Dispose() => Reader.Dispose();
    }

    public class ExcelImporterConfiguration
    {
        private readonly Dictionary<Type, ExcelClassMap> _maps = new Dictionary<Type, ExcelClassMap>();

        public bool SkipBlankLines { get; set; }

        public void RegisterClassMap<T>() where T : ExcelClassMap, new()
        {
            var map = new T();
            _maps[map.Type] = map;
        }

        internal ExcelClassMap GetClassMap(Type type)
        {
            ExcelClassMap map;
            // A type with no registered map throws here, whereas the library maps such a type's
            // properties to heading names by itself.
            if (!_maps.TryGetValue(type, out map))
                throw new InvalidOperationException("No class map is registered for " + type.FullName + ".");
            return map;
        }
    }

    public class ExcelSheet
    {
        private readonly ExcelImporter _importer;
        private int _row;

        internal ExcelSheet(ExcelImporter importer) { _importer = importer; }

        /// <summary>Zero-based row of the heading; the rows above it are skipped, data follows it.</summary>
        public int HeadingIndex { get; set; }

        public IEnumerable<T> ReadRows<T>()
        {
            var map = _importer.Configuration.GetClassMap(typeof(T));
            var reader = _importer.Reader;
            while (_row <= HeadingIndex)
            {
                if (!reader.Read())
                    throw new InvalidOperationException("The sheet has no heading on row " + HeadingIndex + ".");
                _row++;
            }
            while (reader.Read())
            {
                _row++;
                if (_importer.Configuration.SkipBlankLines && IsBlank(reader))
                    continue;
                yield return (T)map.CreateObject(reader);
            }
        }

        private static bool IsBlank(IExcelDataReader reader)
        {
            for (int i = 0; i < reader.FieldCount; i++)
                if (!string.IsNullOrWhiteSpace(Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture)))
                    return false;
            return true;
        }
    }

    public abstract class ExcelClassMap
    {
        internal abstract Type Type { get; }
        internal abstract object CreateObject(IExcelDataReader reader);
    }

    public class ExcelClassMap<T> : ExcelClassMap where T : new()
    {
        private readonly List<OneToOneMap> _maps = new List<OneToOneMap>();

        internal override Type Type => typeof(T);

        protected OneToOneMap<TProperty> Map<TProperty>(Expression<Func<T, TProperty>> expression)
        {
            var member = expression.Body as MemberExpression;
            var property = member?.Member as PropertyInfo;
            if (property == null)
                throw new ArgumentException("The expression is not a property of " + typeof(T).Name + ".", nameof(expression));
            var map = new OneToOneMap<TProperty>(property);
            _maps.Add(map);
            return map;
        }

        internal override object CreateObject(IExcelDataReader reader)
        {
            var value = new T();
            foreach (var map in _maps)
                map.SetValue(value, reader);
            return value;
        }
    }

    public abstract class OneToOneMap
    {
        private readonly PropertyInfo _property;

        internal OneToOneMap(PropertyInfo property) { _property = property; }

        internal int ColumnIndex { get; set; }

        /// <summary>
        /// Every cell is set as its text, with empty text as null, so only string properties work
        /// here, while the library converts cells to the property's type.
        /// </summary>
        internal void SetValue(object instance, IExcelDataReader reader)
        {
            // 021 maps string properties only; an empty or missing cell gives null.
            object cell = ColumnIndex < reader.FieldCount ? reader.GetValue(ColumnIndex) : null;
            string value = Convert.ToString(cell, CultureInfo.InvariantCulture);
            _property.SetValue(instance, value == "" ? null : value);
        }
    }

    public class OneToOneMap<TProperty> : OneToOneMap
    {
        internal OneToOneMap(PropertyInfo property) : base(property) { }

        /// <summary>Reads the property from the zero-based column index.</summary>
        public OneToOneMap<TProperty> WithColumnIndex(int index)
        {
            if (index < 0)
                throw new ArgumentOutOfRangeException(nameof(index));
            ColumnIndex = index;
            return this;
        }
    }
}
