namespace LorriNo
{
    /// <summary>
    /// A sales or purchase trading period read from the ERP: its display text (reference and end
    /// date) and its database ID, kept as text.
    /// </summary>
    public class AnalysisTradingPeriod
    {
        private readonly string sText;
        private readonly string sID;

        public AnalysisTradingPeriod(string text, string id)
        {
            sText = text;
            sID = id;
        }

        public string ID { get { return sID; } }

        public override string ToString()
        {
            return sText;
        }
    }
}
