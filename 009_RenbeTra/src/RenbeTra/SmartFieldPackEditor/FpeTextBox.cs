namespace RenbeTra.SmartFieldPackEditor
{
  #region File Info
  //
	//	File:			RenbeTra.SmartFieldPackEditor.FpeTextBox.cs
	//
	//	Description:	A text box adapted for FPE use.
	//
  #endregion

  #region Imports

  [
  System.ComponentModel.ToolboxItem(false)
  ]
  public class FpeTextBox : System.Windows.Forms.TextBox
  {
    /// <summary>
    /// Plain TextBox kept out of the toolbox; it adds no behaviour of its own.
    /// </summary>
    public FpeTextBox() : base()
    {
    }
  }
  #endregion
}
