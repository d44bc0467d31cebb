using System.Collections.Generic;
using CalbeLor.SAA.Client;

namespace LorriNo
{
    /// <summary>The site's companies as the site-access service lists them: [i,0] name, [i,1] number.</summary>
    public class clsDataTable
    {
        public string[,] sSageCompanyList;

        public clsDataTable()
        {
            List<Company> companies = SAAClientAPI.CompaniesGet("Manager");
            sSageCompanyList = new string[companies.Count, 2];
            for (int i = 0; i < companies.Count; i++)
            {
                sSageCompanyList[i, 0] = companies[i].CompanyName;
                sSageCompanyList[i, 1] = companies[i].CompanyNo.ToString();
            }
        }
    }
}
