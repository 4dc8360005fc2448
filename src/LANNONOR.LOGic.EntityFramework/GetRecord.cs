/*
 * Looks up rows from the Lists, Memberships, LOGFIELDS and Radiomem tables with raw SQL built by
 * String.Format. Each call opens its own LOGicEntities context from one of the two data source
 * properties, which must be set first. Text arguments are trimmed, uppercased and quoted with
 * VFPSQLQuote before insertion. Single-row lookups count matches through QueryCount, return a
 * default record when there are none, and otherwise return the first row.
 */
using System;
using System.Data.Entity.Infrastructure;
using System.Globalization;
using System.Linq;
using LOGicModel;
using LANNONOR.UtilFunctions;

namespace LANNONOR.LOGic.EntityFramework
{
    public class GetRecord
    {
        /// <summary>
        /// Data source passed to GetConnectionString.DataSource for the Lists, LOGFIELDS and
        /// Radiomem lookups.
        /// </summary>
        public string LogDataDataSource { get; set; }
        /// <summary>
        /// Data source used only by the two Memberships queries.
        /// </summary>
        public string DataDataSource { get; set; }

        public List Lists(String FieldName, Object Value)
        {
            // The ToString form of Value is what gets matched, so a null Value throws here before
            // any query runs.
            String V = Value.ToString();
            using (var context = new LOGicEntities(GetConnectionString.DataSource(LogDataDataSource)))
            {
                DbRawSqlQuery<List> query = context.Database.SqlQuery<List>(
                String.Format("SELECT  * FROM Lists where FIELD_NAME={0} and VALUE={1}",
                                FieldName.Trim().ToUpper().VFPSQLQuote(),
                                V.Trim().ToUpper().VFPSQLQuote())
                                );
                // On a match the query runs twice, once for the count and again in ToList. With
                // several matching rows, only the first row in result order is returned.
                if (QueryCount(query) == 0)
                    return BlankListRecord;

                return query.ToList()[0];
            }
        }


        /// <summary>
        /// Default result for Lists and ListsByMisc when nothing matches. The same instance is
        /// returned on every miss, so a caller that changes it also changes later results.
        /// </summary>
        private List BlankListRecord = new List { Comment = "", Descr = "", Field_Name = "", Misc = "" };

        public List ListsByMisc(String FieldName, Object Misc)
        {
            // Works like Lists but matches the MISC column instead of VALUE.
            String V = Misc.ToString();
            using (var context = new LOGicEntities(GetConnectionString.DataSource(LogDataDataSource)))
            {
                DbRawSqlQuery<List> query = context.Database.SqlQuery<List>(
                String.Format("SELECT  * FROM Lists where FIELD_NAME={0} and MISC={1}",
                                FieldName.Trim().ToUpper().VFPSQLQuote(),
                                V.Trim().ToUpper().VFPSQLQuote())
                                );
                if (QueryCount(query) == 0)
                    return BlankListRecord;

                return query.ToList()[0];
            }
        }


        public Membership Memberships(String FieldName, String Call)
        {
            using (var context = new LOGicEntities(GetConnectionString.DataSource(DataDataSource)))
            {
                DbRawSqlQuery<Membership> query = context.Database.SqlQuery<Membership>(
                String.Format("SELECT  * FROM Memberships where FIELD_NAME={0} and CALL={1}",
                                FieldName.Trim().ToUpper().VFPSQLQuote(),
                                Call.Trim().ToUpper().VFPSQLQuote())
                                );
                // With no match, a new Membership with empty Comment and Name is returned.
                if (QueryCount(query) == 0)
                    return new Membership { Comment = "", Name = "" };

                return query.ToList()[0];
            }
        }


        /// <summary>
        /// Returns every Memberships row for the call, whatever its FIELD_NAME, or an empty array
        /// when none match. No count step is needed here.
        /// </summary>
        public Membership[] MembershipsAllByCall(String Call)
        {
            using (var context = new LOGicEntities(GetConnectionString.DataSource(DataDataSource)))
            {
                return context.Database.SqlQuery<Membership>(
                String.Format("SELECT  * FROM Memberships where CALL={0}",
                                Call.Trim().ToUpper().VFPSQLQuote())
                                ).ToArray();
            }
        }

        public Logfield LogFields(String FieldName)
        {
            using (var context = new LOGicEntities(GetConnectionString.DataSource(LogDataDataSource)))
            {
                DbRawSqlQuery<Logfield> query = context.Database.SqlQuery<Logfield>(
                String.Format("SELECT  * FROM LOGFIELDS where FIELD_NAME={0}",
                                FieldName.Trim().ToUpper().VFPSQLQuote())
                                );
                // An empty Field_Name marks a field that has no definition.
                if (QueryCount<Logfield>(query) == 0)
                    return new Logfield { Field_Name = "" };

                return query.ToList()[0];
            }
        }

        public Radiomem RadiomemByChannel(string Category, int Channel)
        {
            using (var context = new LOGicEntities(GetConnectionString.DataSource(LogDataDataSource)))
            {
                // Channel is an int, so it goes into the SQL unquoted, while Category is quoted.
                DbRawSqlQuery<Radiomem> query = context.Database.SqlQuery<Radiomem>(
                String.Format("SELECT  * FROM Radiomem where CATEGORY={0} and CHANNEL={1}",
                                Category.Trim().ToUpper().VFPSQLQuote(),
                                Channel.ToString())
                                );
                // A missing channel yields a Radiomem with Freq 0.1M, the same default the other
                // Radiomem lookups return.
                if (QueryCount(query) == 0)
                    return new Radiomem { Freq = 0.1M };

                return query.ToList()[0];
            }
        }

        public Radiomem RadiomemByFreq(string Category, decimal Freq)
        {
            using (var context = new LOGicEntities(GetConnectionString.DataSource(LogDataDataSource)))
            {
                // InvariantCulture keeps the decimal point a dot, so 14.074M is written as 14.074
                // rather than 14,074 under a comma culture.
                DbRawSqlQuery<Radiomem> query = context.Database.SqlQuery<Radiomem>(
                String.Format("SELECT  * FROM Radiomem where CATEGORY={0} and FREQ={1}",
                                Category.Trim().ToUpper().VFPSQLQuote(),
                                Freq.ToString(CultureInfo.InvariantCulture))
                                );
                if (QueryCount(query) == 0)
                    return new Radiomem { Freq = 0.1M };

                return query.ToList()[0];
            }
        }


        public Radiomem RadiomemByComment(string Category, string Comment)
        {
            using (var context = new LOGicEntities(GetConnectionString.DataSource(LogDataDataSource)))
            {
                // COMMENT is uppercased in SQL to match the uppercased argument, which makes the
                // comparison case-insensitive.
                DbRawSqlQuery<Radiomem> query = context.Database.SqlQuery<Radiomem>(
                String.Format("SELECT  * FROM Radiomem where CATEGORY={0} and UPPER(COMMENT)={1}",
                                Category.Trim().ToUpper().VFPSQLQuote(),
                                Comment.Trim().ToUpper().VFPSQLQuote())
                                );
                if (QueryCount(query) == 0)
                    return new Radiomem { Freq = 0.1M };

                return query.ToList()[0];
            }
        }

        /// <summary>
        /// Runs the query's Count and rethrows any failure as a plain Exception whose message comes
        /// from ExpandExceptionToMessage. The original exception is not kept as the inner
        /// exception.
        /// </summary>
        private int QueryCount<TElement>(DbRawSqlQuery<TElement> query)
        {
            try
            {
                return query.Count();
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ExpandExceptionToMessage());
            }
        }

    }


}
