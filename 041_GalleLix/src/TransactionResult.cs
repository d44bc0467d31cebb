/*
 * Carries the outcome of one transaction: its status, the action taken, the entity name, a message
 * and two identifiers. Every property is a plain get/set over a private field with no validation,
 * so unset strings stay null and enums keep their default value.
 */
using System;

public class TransactionResult
{
    private TransactionStatus statusField;
    private string entityNameField;
    private string messageField;
    private TransactionAction actionField;
    private string cRMIDField;
    private string idField;
    
    public TransactionStatus Status
    {
        get
        {
            return this.statusField;
        }
        set
        {
            this.statusField = value;
        }
    }

    public string EntityName
    {
        get
        {
            return this.entityNameField;
        }
        set
        {
            this.entityNameField = value;
        }
    }
    
    public string Message
    {
        get
        {
            return this.messageField;
        }
        set
        {
            this.messageField = value;
        }
    }
    
    public TransactionAction Action
    {
        get
        {
            return this.actionField;
        }
        set
        {
            this.actionField = value;
        }
    }
    
    /// <summary>
    /// CRMID and ID are separate values, and nothing here links or checks them.
    /// </summary>
    public string CRMID
    {
        get
        {
            return this.cRMIDField;
        }
        set
        {
            this.cRMIDField = value;
        }
    }
    
    public string ID
    {
        get
        {
            return this.idField;
        }
        set
        {
            this.idField = value;
        }
    }
}
