/*
 * Lists the kinds of data a filtering field can hold; members take implicit values from 0 for Text
 * to 8 for ImagePath.
 */
using System;
using LorviLin.Common.Attributes;

namespace LorviLin.ContentRepository.FilteringModel
{
	[Serializable]
	[SerializedIn("Excel and PowerPoint files when exporting Tombstones. Do not rename the values")]
	public enum FieldType
	{
		#pragma warning disable 1591
		Text,
		Date,
		Boolean,
		Double,
		ConstrainedText,
		ConstrainedTextList,
		Unsupported,
		Id,
		ImagePath
	}
}
