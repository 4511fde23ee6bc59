/*
 * Event data carrying one text string, set at construction and read-only afterwards.
 */
using System;

using RenbeTra.SmartFieldPackEditor;

namespace RenbeTra.SmartFieldPackEditor
{
	public class TextBoxVisibleEventArgs:EventArgs
	{
		private string _text;

		public TextBoxVisibleEventArgs(string text):
			base()
		{
			_text=text;
		}

		public string Text
		{
			get
			{ return _text;}
		}
	}
}
