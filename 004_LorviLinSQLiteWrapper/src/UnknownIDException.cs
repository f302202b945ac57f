/*
 * Exception carrying an id that was not found in the table and its row position, which are
 * formatted into two localized import messages.
 */
using LorviLin.Common.Language;

namespace LorviLin.SQLiteWrapper
{
    public class UnknownIDException : System.Exception
    {
        private readonly object _id;
        private readonly int _rowNumber;

        public UnknownIDException(object id, int rowNumber)
        {
            _id = id;
            _rowNumber = rowNumber;
        }

        public string MessageWithRespectToPPT => string.Format(Messages.Instance.Tombstone.ImportUnknownIDPpt, _rowNumber, _id);
        /// <summary>
        /// The Excel message adds one to the stored row number, so row 3 is shown as 4.
        /// </summary>
        public string MessageWithRespectToExcel => string.Format(Messages.Instance.Tombstone.ImportUnknownIDExcel, _rowNumber + 1, _id);
    }
}
