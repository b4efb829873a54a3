/*
 * Contact fields shared by search results and details. The date is written to XML only as text,
 * and the two partner lookup ids are read from JSON but kept out of the XML.
 */
using System;
using System.Xml.Serialization;

namespace DynamicsLibrary.Models
{
    [Serializable]
    public class Contact
    {
        public string Contactid { get; set; }
        public string Lastname { get; set; }
        public string Middlename { get; set; }
        public string tpo_initials { get; set; }
        [XmlIgnore]
        public DateTime? Birthdate { get; set; }
        /// <summary>
        /// Same dd-MM-yyyy text form as in Child; null when Birthdate is null.
        /// </summary>
        public string Geboortedatum
        {
            get => Birthdate?.ToString("dd-MM-yyyy");
            set => Birthdate = DateTime.Parse(value);
        }
        [XmlIgnore]
        public string _tpo_partnerid_value { get; set; }
        [XmlIgnore]
        public string _tpo_partnerlinkid_value { get; set; }
    }
}
