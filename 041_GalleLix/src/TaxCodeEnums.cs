// The EC tax settings of TaxCode; no caller reads or sets a value of them.
public enum EcFreightEnum
{
}

public enum EcTermsEnum
{
}

public enum EcTypeEnum
{
}
