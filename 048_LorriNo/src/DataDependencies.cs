namespace LorriNo
{
    /// <summary>
    /// Method to display an exception
    /// </summary>
    /// <param name="exception">The exception to display</param>
    public delegate void DisplayMMSMessageMethod(Sage.Accounting.Exceptions.SageAccountingException exception);

    /// <summary>
    /// Delegate used to display a message.
    /// </summary>
    /// <param name="message">The text of the message.</param>
    /// <param name="caption">The caption of the dialog box.</param>
    /// <param name="buttons">The dialog box buttons.</param>
    /// <param name="icon">The dialog box icon.</param>
    public delegate void DisplayMessageMethod(string message, string caption, System.Windows.Forms.MessageBoxButtons buttons
                                              , System.Windows.Forms.MessageBoxIcon icon);

    /// <summary>
    /// Delegate used to display some text in a dialog box.
    /// </summary>
    /// <param name="text">The text to display.</param>
    public delegate void DisplayTextMethod(string text);

    /// <summary>
    /// Delegate for the background function used by the Wait Dialog Box
    /// </summary>
    /// <param name="e">The WorkMethodEventArgs</param>
    public delegate void WorkMethod(WorkMethodEventArgs e);
}
