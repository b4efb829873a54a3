/*
 * Extends Contact with address, phone, identity, employment and marital fields. These are filled
 * by a contacts query that sends no $select, so every column comes back. A separate query per
 * contact fills the Children list.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace DynamicsLibrary.Models
{
    [Serializable]
    public class ContactDetails : Contact
    {
        public string Firstname { get; set; }
        public string Address1_city { get; set; }
        public string Address1_country { get; set; }
        public string Address1_line1 { get; set; }
        public string Address1_line2 { get; set; }
        public string Address1_line3 { get; set; }
        public string Address1_postalcode { get; set; }
        public string Emailaddress1 { get; set; }
        public string Telephone1 { get; set; }
        public string Telephone2 { get; set; }
        public string Telephone3 { get; set; }
        public string tpo_accountnumber { get; set; }
        public string tpo_bic { get; set; }
        public string tpo_birthcountry { get; set; }
        public string tpo_gender { get; set; }
        /// <summary>
        /// The nullable number and flag fields stay null when the JSON value is null, instead of
        /// becoming zero or false.
        /// </summary>
        public decimal? tpo_grosssalaryfromemployment { get; set; }
        public string tpo_highestfinishededucation { get; set; }
        public string tpo_identificationnumber { get; set; }
        public string tpo_imigrationlicense { get; set; }
        public bool? tpo_isprivatlyaccountable { get; set; }
        public string tpo_kindofidentification { get; set; }
        public string tpo_maritalstatus { get; set; }
        public string tpo_nationality { get; set; }
        public string tpo_occupation { get; set; }
        public string tpo_occupationfunction { get; set; }
        public string tpo_placeofbirth { get; set; }
        public bool? tpo_smokker { get; set; }
        public bool? tpo_weddingdisbanded { get; set; }
        [XmlIgnore]
        public DateTime? tpo_weddingdisbandeddate { get; set; }
        /// <summary>
        /// Text form of tpo_weddingdisbandeddate in dd-MM-yyyy, or null when unset. The setter
        /// parses with DateTime.Parse and throws on unreadable text.
        /// </summary>
        public string DatumGescheiden
        {
            get => tpo_weddingdisbandeddate?.ToString("dd-MM-yyyy");
            set => tpo_weddingdisbandeddate = DateTime.Parse(value);
        }
        /// <summary>
        /// Starts as an empty list, so a contact with no children still has a list;
        /// GetContactDetails.AddChildren replaces it with the rows it fetches.
        /// </summary>
        public List<Child> Children { get; set; } = new List<Child>();
    }
}
