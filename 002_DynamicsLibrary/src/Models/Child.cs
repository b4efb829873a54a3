/*
 * Child record deserialized from JSON. Its birth date is held as a nullable DateTime but appears
 * in the XML only as the Geboortedatum text.
 */
using System;
using System.Xml.Serialization;

namespace DynamicsLibrary.Models
{
    [Serializable]
    public class Child
    {
        public string tpo_childrenid { get; set; }
        public string tpo_lastname { get; set; }
        public string tpo_middlename { get; set; }
        public string tpo_firstname { get; set; }
        public string tpo_gendercode { get; set; }
        public string tpo_initials { get; set; }
        public string _tpo_parent1id_value { get; set; }
        public string _tpo_parent2id_value { get; set; }
        [XmlIgnore]
        public DateTime? tpo_birthdate { get; set; }
        /// <summary>
        /// Formats the date as day-month-year, e.g. 7 March 2010 becomes "07-03-2010", and gives
        /// null when there is no date. The setter uses DateTime.Parse, so a null or unreadable
        /// value throws.
        /// </summary>
        public string Geboortedatum
        {
            get => tpo_birthdate?.ToString("dd-MM-yyyy");
            set => tpo_birthdate = DateTime.Parse(value);
        }
    }
}
