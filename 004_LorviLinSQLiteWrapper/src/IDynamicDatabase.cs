/*
 * Declares the contract for a disposable store whose columns can be read, added, changed and
 * removed at runtime, alongside row reads filtered by BaseCondition lists, row writes and deletes
 * keyed by a caller-named ID column, distinct-value lookups and minimum and maximum date and
 * amount queries.
 */
using System;
using System.Collections.Generic;
using LorviLin.SQLiteWrapper.SQLConditions;

namespace LorviLin.SQLiteWrapper
{
    public interface IDynamicDatabase : IDisposable
    {
        List<IColumnModel> GetSchema();
        List<object> GetEntriesByOrderedIDs(string idColumnName, List<long> ids, string entriesColumnName);

        /// <summary>
        /// Conditions, columnToExclude and limit default to null and ascending defaults to true;
        /// each returned row maps column names to their values.
        /// </summary>
        List<Dictionary<string, object>> GetFilteredContentRows(
            List<BaseCondition> conditions = null, string columnToExclude = null, int? limit = null, string orderBy = "", bool ascending = true);

        long CountRows(List<BaseCondition> conditions);

        void InsertOrUpdate(string idColumnName, List<Dictionary<string, object>> columnNamesToValue);

        void Insert(Dictionary<string, object> columnNameToValue);

        void Update(string idColumnName, long id, Dictionary<string, object> dictionary);

        void DeleteEntry(string idColumnName, long id);

        void UpdateField(IColumnModel column);

        void AddField(IColumnModel column);

        void DeleteField(IColumnModel column);

        List<string> GetDistinctValues(string columnName, List<BaseCondition> conditions);

        DateTime GetMinDate(string dateColumnName);

        DateTime GetMaxDate(string dateColumnName);

        double GetMinAmount(string amountColumnName);
        double GetMaxAmount(string amountColumnName);

        /// <summary>
        /// Because forbiddenNames is a params array, callers may pass no names, several names, or
        /// an existing array.
        /// </summary>
        string GetValidFieldName(string friendlyName, params string[] forbiddenNames);

        Dictionary<string, object> GetByID(string idColumnName, long id, string columnToExclude = null);

        object GetValueByIDAndColumnName(string idColumnName, string columnName, long id);
    }
}
