/*
 * Exception that carries a tombstone number and the names of its missing required fields. It
 * formats them into localized messages, one worded for PowerPoint and one for Excel.
 */
using System;
using System.Collections.Generic;
using LorviLin.Common.Language;
using Strings = LorviLin.Common.Language.Messages;
using LorviLin.Common.Attributes;
using Method = LorviLin.Common.Attributes.Method;
using System.Linq;

namespace LorviLin.ContentRepository.Tombstone
{
	[Serializable, SerializedIn("Exchanges between Excel and PowerPoint for legacy Tombstones", Method.ExcelAddin)]
	public class MissingRequiredFieldsException : Exception
	{
		private readonly List<string> _missingFields;
		private readonly int _tombstoneNumber;

		public MissingRequiredFieldsException(int tombstoneNumber, List<string> missingFields)
		{
			_missingFields = missingFields;
			_tombstoneNumber = tombstoneNumber;
		}

		private string MissingFields
		{
			// Joins the names with ", ", for example ["Client","Date"] becomes "Client, Date"; an
			// empty list makes Aggregate throw.
			get { return _missingFields.Aggregate((mrf1, mrf2) => mrf1 + ", " + mrf2); }
		}

		public string MessageWithRespectToPpt
		{
			get { return string.Format(Strings.Instance.Tombstone.ImportMissingRequiredFieldsPpt, _tombstoneNumber, MissingFields); }
		}

		public string MessageWithRespectToExcel
		{
			// The Excel message shows the number plus 2, so tombstone 3 is reported as 5.
			get { return string.Format(Strings.Instance.Tombstone.ImportMissingRequiredFieldsExcel, _tombstoneNumber + 2, MissingFields); }
		}
	}
}
