using System;
using Sage.Utilities;

namespace Sage.OtlSyncFramework
{
  /// <summary>
  /// This class represents one conflict detail object for the field
  /// with different values in local and the server table
  /// </summary>
  [Serializable]
  public class SOSF_ConflictDetails
  {
    #region Private members
    /// <summary>
    /// The owner is not serialized, so after deserialization Owner is null until set again, and
    /// DataLoss needs it for one-sided values.
    /// </summary>
    [NonSerialized]
    private SOSF_ConflictHeader fOwner;
    private string fFieldName;
    private string fOtlValue;
    private string fServerValue;
    #endregion

    /// <summary>
    /// Default constructor - required by serialization
    /// </summary>
    public SOSF_ConflictDetails()
    {}

    /// <summary>
    /// Basic constructor for the class
    /// </summary>
    /// <param name="aOwner">Conflict Header which owns this Conflict Details item</param>
    /// <param name="aFieldName">Name of the field this conflict is about</param>
    /// <param name="aOtlValue">Value of the field in Local database</param>
    /// <param name="aServerValue">Value of the field in Server database</param>
    public SOSF_ConflictDetails(SOSF_ConflictHeader aOwner, string aFieldName, 
      string aOtlValue, string aServerValue)
    {
      Owner = aOwner;
      FieldName = aFieldName;
      OtlValue = aOtlValue;
      ServerValue = aServerValue;
    }

    #region Standard Properties Set/Get
    /// <summary>
    /// Conflict header this conflict detail object is part of
    /// </summary>
    public SOSF_ConflictHeader Owner
    {
      set { fOwner = value; }
      get { return fOwner; }
    }
    /// <summary>
    /// Name of the field this conflict is about
    /// </summary>
    public string FieldName
    {
      set { fFieldName = value; }
      get { return fFieldName; }
    }
    /// <summary>
    /// Value of the field in Local database
    /// </summary>
    public string OtlValue
    {
      set 
      {
        // Null is stored as an empty string, so OtlValue is never null after a set.
        value = (value == null) ? "" : value;
        DateTime otlValue;
        // A value that parses as a date but is not a set date is stored as empty, so an unset date
        // on one side equals a blank on the other.
        if (DateTime.TryParse(value, out otlValue) && !TorviVex.IsDateSet(otlValue))
        {
          fOtlValue = "";
        }
        else
        {
          fOtlValue = value;
        }
      }
      get { return fOtlValue; }
    }
    /// <summary>
    /// Value of the field in Server database
    /// </summary>
    public string ServerValue
    {
      set 
      {
        // Same rules as OtlValue: null becomes empty and an unset date becomes empty.
        value = (value == null) ? "" : value;
        DateTime serverValue;
        if (DateTime.TryParse(value, out serverValue) && !TorviVex.IsDateSet(serverValue))
        {
          fServerValue = "";
        }
        else
        {
          fServerValue = value;
        }
      }
      get { return fServerValue; }
    }
    #endregion

    #region Other methods
    /// <summary>
    /// This methods computes and returns Data loss flag for the conflict
    /// details
    /// </summary>
    public SOSF_DataLossFlag DataLoss
    {
      get 
      {
        // Equal values, or both empty, mean no data loss.
        if ((OtlValue == ServerValue) ||
          (string.IsNullOrEmpty(OtlValue) && string.IsNullOrEmpty(ServerValue)))
        {
          return SOSF_DataLossFlag.dlNoDataLoss;
        }
        else
        {
          if ((OtlValue == "") || (ServerValue == ""))
          {
            // Exactly one side is empty here. If the winning side is the empty one, its blank
            // overwrites the other value and the data is lost; otherwise the value is added. For
            // example, Otl "" and Server "Smith" with the Otl side winning gives dlLost.
            if (((Owner.WhoWon == SOSF_ConflictResolvingWinner.wnOTL) && (OtlValue == ""))
              || ((Owner.WhoWon == SOSF_ConflictResolvingWinner.wnServer) && (ServerValue == "")))
            {
              return SOSF_DataLossFlag.dlLost;
            }
            else
            {
              return SOSF_DataLossFlag.dlDataAdded;
            }
          }
          else
          {
            // Both sides hold different non-empty values, so the winner replaces the other one.
            return SOSF_DataLossFlag.dlDataChanged;
          }
        }
      }
    }
    #endregion
  }
}
