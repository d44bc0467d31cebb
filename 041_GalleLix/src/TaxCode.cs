/// <summary>
/// Public-field record describing a tax code: its numeric code and display strings, two rate
/// values, EC freight, terms and type settings, and input and output nominal specifications with
/// existence flags and protected internal copies. It also holds an OpLock byte array. It has no
/// behaviour.
/// </summary>
public class TaxCode
{
    public NominalSpecification BindingInputNominalCode;
    public NominalSpecification BindingOutputNominalCode;
    public short Code;
    public string CodeAndName;
    public string CodeString;
    public EcFreightEnum ECFreight;
    public EcTermsEnum ECTerms;
    public string ECTermsDescription;
    public EcTypeEnum ECType;
    public bool IncludeInTaxReturn;
    public NominalSpecification InputNominalCode;
    public bool InputNominalCodeExists;
    protected internal NominalSpecification InputNominalCodeProtected;
    public bool IsDefault;
    public string Name;
    public bool NotionalAcquisitionTax;
    public byte[] OpLock;
    public NominalSpecification OutputNominalCode;
    public bool OutputNominalCodeExists;
    protected internal NominalSpecification OutputNominalCodeProtected;
    public decimal Rate;
    public decimal TaxRate;
}
