/*
 * Reads one table's schema and records from a remote GraphQL API, sending each query as an
 * authenticated POST through SendQueryAsync. GetSchemaAsync builds the field list and stores it in
 * _schema. Fields of tables reached through single reference fields are added to that list as
 * foreign fields. The record-reading methods look fields up in _schema, so GetSchemaAsync must run
 * before them. For every record returned, the records it references are fetched with one extra
 * query per referenced table, and the results are handed to PitchlyRow.FromDTO.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using LorviLin.Common.Authentication;
using LorviLin.Common.Collections;
using LorviLin.Common.Config;
using LorviLin.Common.Extensions;
using LorviLin.Common.Helpers;
using LorviLin.Common.Network.WebRequest;
using LorviLin.Common.Serialization;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs;
using LorviLin.ContentRepository.Tombstone.Connectors.Pitchly.DTOs.Filters;

namespace LorviLin.ContentRepository.Tombstone.Connectors.Pitchly
{
    internal class PitchlyWebProvider: IPitchlyDataProvider
    {
        /// <summary>
        /// Fetches every table of the workspace, not just the target one, because foreign fields
        /// need the referenced tables' definitions; enum choices and the target table of reference
        /// fields come back through the inline fragments.
        /// </summary>
        private const string WorkspaceSchemaQuery = @"
query workspace($id: ID!) {
  workspace(id: $id) {
    tables {
        id
        name
        fields {
          id
          name
          type
          primary
          required
          ... on EnumField {
            choices
          }
          ... on ReferenceField {
            table {
              id
              name
            }
          }
        }
    }
  }
}";
        /// <summary>
        /// Cursor-paged search: first caps the number of edges, after is the cursor of the last
        /// edge already read, and each edge's cursor is returned so the caller can ask for the next
        /// page.
        /// </summary>
        private const string SearchResultsQuery = @"
query ($tableId: ID!, $filter: JSON, $first: Int, $after: String, $sort: JSON, $search:String) {
  recordsConnection(tableId: $tableId, filter: $filter, first: $first, after: $after, sort: $sort, search: $search) {
    edges {
      node {
        id
        fields {
          fieldId
          value
        }
      }
      cursor
    }
  }
}";
        /// <summary>
        /// The by-ID query loads only the records whose IDs are in $in; the count query on the same
        /// line takes the search variables but asks only for totalCount.
        /// </summary>
        private const string GetRecordsByIdQuery= @"
query ($tableId: ID!, $in : [String!]) {
  recordsConnection(tableId: $tableId, in:$in) {
    edges {
      node {
        id
        fields {
          fieldId
          value
        }
      }
    }
  }
}"; private const string DataRowCountQuery = @"
query ($tableId: ID!, $filter: JSON, $first: Int, $after: String, $sort: JSON, $search:String) {
  recordsConnection(tableId: $tableId, filter: $filter, first: $first, after: $after, sort: $sort, search: $search) {
    totalCount
  }
}";

        private readonly HttpClient _httpClient = new HttpClient(HttpClientWrapper.GetClientHandler());

        /// <summary>
        /// Builds the full table ID that queries expect, e.g. workspace "w1" and table "t2" give
        /// "w1|t2"; GetTableId reverses this by taking the text after the last separator.
        /// </summary>
        private string TableIdWithWorkspace => $"{_workspaceId}{IdSeparator}{_tableId}";
        private const char IdSeparator = '|';

        private readonly string _workspaceId;
        private readonly string _tableId;
        private readonly OAuth2Service _authenticationService;
        private DatabaseSchema _schema;

        /// <summary>
        /// The OAuth2 service is built once here and then used by every request to add its
        /// authorization header; it is given an empty scope list.
        /// </summary>
        public PitchlyWebProvider(string workspaceId, string tableId, string clientId)
        {
            this._workspaceId = workspaceId;
            this._tableId = tableId;
            this._authenticationService = new OAuth2Service(
                new Uri(EndPoints.PitchlyAuthenticationEndpoint),
                clientId,
                new Uri("https://lorvilin.net/oauth/callback"),
                 new Uri(EndPoints.PitchlyAuthenticationTokenEndpoint),
                 new PKCEHelper(),
                new string[0]
            );
        }

        /// <summary>
        /// Also caches the schema in _schema, which ExtractRequiredForeignRecordIds reads on every
        /// later record fetch.
        /// </summary>
        public async Task<DatabaseSchema> GetSchemaAsync()
        {
            var workspaceDto = await this.GetWorkspaceDtoAsync();
            var fields = this.GetFieldsFromWorkspaceDto(workspaceDto);

            var collectionFields = GenericKeyedCollection<string, PitchlyField>.FromEnumerable(item => item.UniqueId, fields);

            this._schema = new DatabaseSchema(collectionFields);
            return this._schema;
        }

        private async Task<PitchlyWorkspaceDTO> GetWorkspaceDtoAsync()
        {
            var variables = new (string name, object value)[]
            {
                ("id", this._workspaceId ),
            };

            var workspaceDto = await this.SendQueryAsync<PitchlyWorkspaceDTO>("workspace", WorkspaceSchemaQuery, variables);
            return workspaceDto;
        }

        private IEnumerable<PitchlyField> GetFieldsFromWorkspaceDto(PitchlyWorkspaceDTO workspaceDto)
        {
            PitchlyTableDTO[] tableDtos = workspaceDto.Tables;
            // Tables are matched on their short ID, so Single throws if no table, or more than one
            // table, ends in _tableId.
            PitchlyTableDTO tableDto = tableDtos.Single(t => GetTableId(t) == _tableId);

            List<PitchlyFieldDTO> fieldDtos = ExcludeUnhandledFields(tableDto.Fields);

            // The target table's own fields are tagged with the short table ID and placed ahead of
            // the foreign fields in the result.
            var result = fieldDtos.Select(dto => new PitchlyField(dto) { Table = _tableId }).ToList();

            var foreignFields = GetForeignFields(fieldDtos, tableDtos);
            return result.Concat(foreignFields);
        }

        /// <summary>
        /// Follows reference fields only one level: the fields of a referenced table are added, but
        /// that table's own references are not expanded further.
        /// </summary>
        private IEnumerable<PitchlyField> GetForeignFields(IEnumerable<PitchlyFieldDTO> targetTableFields, IEnumerable<PitchlyTableDTO> tableDtos)
        {
            List<PitchlyFieldDTO> referenceFields = targetTableFields
                              .Where(f => f.Type == PitchlyFieldType.Ref)
                              .ToList();

            List<string> foreignTableIds = referenceFields
                .Where(f => f.Table != null)
                .Select(f => GetTableId(f.Table))
                .Distinct()
                .ToList();

            var foreignTables = tableDtos.Where(d => foreignTableIds.Contains(GetTableId(d)));

            // Each reference field produces its own full set of the referenced table's fields, so
            // two reference fields pointing at the same table yield two sets, each tied to its
            // reference field.
            IEnumerable<PitchlyField> foreignFields = referenceFields.SelectMany((PitchlyFieldDTO referenceField) => GetForeignFields(foreignTables, referenceField));
            return foreignFields;
        }

        private string GetTableId(PitchlyTableDTO table) => table.Id.Split(IdSeparator).Last();

        /// <summary>
        /// Matches on the full table ID, unlike the short-ID filter used by the caller; Single
        /// throws unless exactly one table matches.
        /// </summary>
        private static IEnumerable<PitchlyField> GetForeignFields(IEnumerable<PitchlyTableDTO> referencedDatabases, PitchlyFieldDTO referenceField)
        {
            IEnumerable<PitchlyFieldDTO> referencedTableFields = ExcludeUnhandledFields(referencedDatabases
                .Single(d => d.Id == referenceField.Table.Id)
                .Fields
            );

            return referencedTableFields.Select((dto) => new ForeignPitchlyField(dto, referenceField));
        }

        private static List<PitchlyFieldDTO> ExcludeUnhandledFields(PitchlyFieldDTO[] fields)
        {
            return fields.Where(IsHandled).ToList();
        }

        /// <summary>
        /// A reference field with no target table is dropped, since its foreign fields cannot be
        /// resolved; multi-reference, lookup, formula, timestamp and unreal fields are dropped as
        /// well.
        /// </summary>
        private static bool IsHandled(PitchlyFieldDTO field)
        {
            if(field.Type == PitchlyFieldType.Ref && field.Table == null)
            {
                return false;
            }

            return field.Type != PitchlyFieldType.RefMultiple
                   && field.Type != PitchlyFieldType.Unreal
                   && field.Type != PitchlyFieldType.Lookup
                   && field.Type != PitchlyFieldType.Formula
                   && field.Type != PitchlyFieldType.CreatedAt
                   && field.Type != PitchlyFieldType.UpdatedAt;
        }

        /// <summary>
        /// A null limit sends a null page size, and a null after starts from the beginning. Rows
        /// come back in edge order, because Task.WhenAll keeps the order of its tasks.
        /// </summary>
        public async Task<PitchlyRow[]> GetLimitedSearchResultsRowsAsync(PitchlyFilterDTO pitchlyFilterDto, int? limit, string after, string searchString, PitchlyField sortField = null, bool ascending = true)
        {
            var variables = new (string name, object value)[]
            {
                ("tableId",$"{this._workspaceId}|{ this._tableId}"),
                ("filter", pitchlyFilterDto),
                ("first", limit),
                ("after", after),
                ("sort", GetSortVariable(sortField, ascending)),
                ("search", searchString)
            };

            var connectionDto = await this.SendQueryAsync<PitchlyRecordConnectionDTO>("recordsConnection", SearchResultsQuery, variables);
            var rowTasks = connectionDto.Edges.Select(async (PitchlyEdgeDTO edge) =>
            {
                PitchlyNodeDTO nodeDTO = edge.Node;
                var referencedRequiredRecords = await GetNeededForeignRecordsAsync(nodeDTO);
                return PitchlyRow.FromDTO(nodeDTO, referencedRequiredRecords, edge.Cursor);
            });
            return (await Task.WhenAll(rowTasks)).ToArray();
        }


        /// <summary>
        /// With no field an empty list is sent, meaning no sorting; otherwise one entry is sent,
        /// e.g. { order = "desc", column = field.IdInDatabase } for a descending sort.
        /// </summary>
        private static object GetSortVariable(PitchlyField field, bool ascending)
        {
            if (field == null)
            {
                return new List<object>();
            }
            return new { order = ascending ? "asc" : "desc", column = field.IdInDatabase }.Yield();
        }

        /// <summary>
        /// Only totalCount is requested, so the caller reads the count from the returned connection
        /// and its edges are not filled.
        /// </summary>
        public async Task<PitchlyRecordConnectionDTO> GetSearchResultsTotalCountAsync(PitchlyFilterDTO pitchlyFilterDto, string searchString)
        {
            var variables = new (string name, object value)[]
            {
                ("tableId",this.TableIdWithWorkspace),
                ("filter", pitchlyFilterDto),
                ("search", searchString)
            };

            var result = await this.SendQueryAsync<PitchlyRecordConnectionDTO>("recordsConnection", DataRowCountQuery, variables);
            return result;
        }

        /// <summary>
        /// The minimum is the field's value in the first non-empty row of an ascending sort; it is
        /// null when no such row exists.
        /// </summary>
        public async Task<object> GetFieldMinValueAsync(PitchlyField field)
        {
            PitchlyRow row = await this.GetFieldSortedFirstNonEmptyValueAsync(field, true);
            return GetFieldValueFromRow(field.UniqueId, row);
        }

        /// <summary>
        /// The maximum comes from the same lookup sorted descending.
        /// </summary>
        public async Task<object> GetFieldMaxValueAsync(PitchlyField field)
        {
            PitchlyRow row = await this.GetFieldSortedFirstNonEmptyValueAsync(field, false);
            return GetFieldValueFromRow(field.UniqueId, row);
        }

        private async Task<PitchlyRow> GetFieldSortedFirstNonEmptyValueAsync(PitchlyField field, bool ascending)
        {
            // Filtering out empty values keeps nulls from becoming the first row of the sort.
            var conditionDTO = new ConditionGroupDTO(ConditionDTOFactory.CreateNotNullFilterForField(field), "and");
            var filterDTO = new PitchlyFilterDTO(conditionDTO.Yield(), "and");

            var variables = new (string name, object value)[]
            {
                ("tableId",$"{this._workspaceId}|{ this._tableId}"),
                ("filter", filterDTO),
                ("sort", GetSortVariable(field, ascending)),
                ("first", 1),
                ("after", null),
            };
            var connectionDto = await this.SendQueryAsync<PitchlyRecordConnectionDTO>("recordsConnection", SearchResultsQuery, variables);
            var edge = connectionDto.Edges.FirstOrDefault();
            var record = edge?.Node;
            if(record == null)
            {
                return null;
            }
            var referencedRecordDTOs = await GetNeededForeignRecordsAsync(record);
            return PitchlyRow.FromDTO(record, referencedRecordDTOs, edge.Cursor);
        }

        /// <summary>
        /// Sends one by-ID query per referenced table, all at once, and merges the found nodes into
        /// a dictionary keyed by record ID; ToDictionary throws if the same ID comes back twice.
        /// </summary>
        private async Task<Dictionary<string, PitchlyNodeDTO>> GetNeededForeignRecordsAsync(PitchlyNodeDTO nodeDTO)
        {
            var referencedRecordIdsByTable = ExtractRequiredForeignRecordIds(nodeDTO);
            var foundRecordDTOs=  await Task.WhenAll(referencedRecordIdsByTable.Keys.Select((string tableId) =>
            {
                var variables = new (string name, object value)[]
                {
                    ("tableId", tableId),
                    ("in", referencedRecordIdsByTable[tableId]),
                };
                return this.SendQueryAsync<PitchlyRecordConnectionDTO>("recordsConnection", GetRecordsByIdQuery, variables);
            }));

            var allRecordDTOs = foundRecordDTOs.SelectMany((PitchlyRecordConnectionDTO foreignRecord) => foreignRecord.Edges.Select(e=>e.Node));
            return allRecordDTOs.ToDictionary(n=>n.Id);
        }

        /// <summary>
        /// Keeps only reference fields whose cell has a value and groups the referenced IDs by the
        /// table of the matching foreign field. For example, two rows pointing at "a" and "a" give
        /// one distinct "a". A field with no foreign field gives a null key, which makes
        /// ToDictionary throw.
        /// </summary>
        private Dictionary<string, object> ExtractRequiredForeignRecordIds(PitchlyNodeDTO nodeDTO)
        {
            return nodeDTO.Fields.Where(f =>
            {
                PitchlyField field = this._schema.GetField(f.FieldId);
                return field?.Type == PitchlyFieldType.Ref && f.Value?.Val != null;
            })
                .GroupBy(f=>this._schema.GetForeignField(f.FieldId)?.Table, f=>f)
                .ToDictionary(group=>group.Key, group=>(object)group.Select(f=>f.Value.Val).Distinct());
        }

        /// <summary>
        /// Returns null both for a missing row and for a row with no cell for the field.
        /// </summary>
        private static object GetFieldValueFromRow(string fieldId, PitchlyRow row)
        {
            var cell = row?.AllColumns.FirstOrDefault(c => c.FieldId == fieldId);
            if(cell == null)
            {
                return null;
            }
            return cell.Value.Val;
        }

        /// <summary>
        /// Variables become a name-to-value map, so a repeated name makes ToDictionary throw. A
        /// fresh authorization header is added to each request.
        /// </summary>
        private async Task<TData> SendQueryAsync<TData>(string operationName, string query, params (string name, object value)[] variables)
        {
            using(HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Post, "https://api.pitchly.com/graphql"))
            {


                var payloadObject = new
                {
                    query = query,
                    variables = variables.ToDictionary(v=>v.name, v=>v.value),
                };
                string serializedPayload = payloadObject.SerializeToJavaScriptJson();

                request.Content = new StringContent(serializedPayload, Encoding.UTF8, MimeTypesHelper.GetMimeType(CommonExtensions.Json));

                await OAuth2HeaderHelper.AddAuthenticationHeaderAsync(request.Headers, this._authenticationService);

                using (HttpResponseMessage response = await _httpClient.SendAsync(request))
                {
                    string responseBody = await response.Content.ReadAsStringAsync();
                    if (!response.IsSuccessStatusCode)
                    {
                        // A failed status throws with the response body included in the message.
                        throw new HttpRequestException($"Request failed with status {response.StatusCode}, content = {responseBody}");
                    }

                    var graphqlResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<GraphQLResponseDTO<TData>>(responseBody);
                    // The data object is keyed by the query's root field, so operationName must
                    // match it, e.g. "workspace" or "recordsConnection".
                    return graphqlResponse.Data[operationName];
                }
            }

        }
    }
}
