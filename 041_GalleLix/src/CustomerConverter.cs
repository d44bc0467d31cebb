/*
 * Builds a CustomerInfo from an ERPData bag by looking up five named values and converting each
 * one. A value that comes back null leaves its property at the default, so missing keys give zero,
 * false or null rather than an error.
 */
using System;
using Sage.Web.Services.Framework;

public class CustomerConverter {
    public CustomerConverter() {
    }

    public CustomerInfo ConvertCustomerInfo(ERPData data) {
        CustomerInfo custInfo = new CustomerInfo();
        object tempValue;
        
        // Get the values of interest
        tempValue = Utilities.GetNamedValue("CustomerAccountNumber", data.DataList);
        if (tempValue != null) {
            custInfo.CustomerReference = tempValue.ToString();
        }
        
        tempValue = Utilities.GetNamedValue("AvailableCredit", data.DataList);
        if (tempValue != null) {
            custInfo.AvailableCredit = Convert.ToDouble(tempValue);
        }
        
        tempValue = Utilities.GetNamedValue("CreditLimit", data.DataList);
        if (tempValue != null) {
            custInfo.CreditLimit = Convert.ToDouble(tempValue);
        }

        tempValue = Utilities.GetNamedValue("AccountIsOnHold", data.DataList);
        if (tempValue != null) {
            custInfo.OnHold = Convert.ToBoolean(tempValue); 
        }

        tempValue = Utilities.GetNamedValue("AccountBalance", data.DataList);
        if (tempValue != null)
        {
            custInfo.OutstandingBalance = Convert.ToDouble(tempValue);
        }

        return custInfo;
               
    }
}
