/*
 * Builds OData $filter expressions. The search overload joins, with "and", a startswith test for
 * each non-blank text field and a same-day test on birthdate. The id overload gives an equality
 * test on contactid. Both return an empty string when nothing applies, and GetClient then sends no
 * $filter.
 */
using System;
using System.Text;

namespace DynamicsLibrary.Utils
{
    internal static class GetFilter
    {
        /// <summary>
        /// Example: achternaam "O'Brien" and postcode "1234", all else blank, give
        /// "startswith(lastname,'O''Brien') and startswith(address1_postalcode,'1234')".
        /// </summary>
        public static string Execute(string achternaam, string voorletters, string voornaam, DateTime geboortedatum,
            string postcode)
        {
            var builder = new StringBuilder();

            if (!string.IsNullOrWhiteSpace(achternaam)) AppendFilter(builder, "startswith(lastname,'" + Escape(achternaam) + "')");
            if (!string.IsNullOrWhiteSpace(voorletters)) AppendFilter(builder, "startswith(tpo_initials,'" + Escape(voorletters) + "')");
            if (!string.IsNullOrWhiteSpace(voornaam)) AppendFilter(builder, "startswith(firstname,'" + Escape(voornaam) + "')");
            // DateTime.MinValue means no date. Only the yyyy-MM-dd part is sent, and the On
            // function matches the whole day.
            if (geboortedatum != DateTime.MinValue) AppendFilter(builder, "Microsoft.Dynamics.CRM.On(PropertyName='birthdate',PropertyValue='" + geboortedatum.ToString("yyyy-MM-dd") + "')");
            if (!string.IsNullOrWhiteSpace(postcode)) AppendFilter(builder, "startswith(address1_postalcode,'" + Escape(postcode) + "')");

            return builder.ToString();
        }

        public static string Execute(string contactid)
        {
            var builder = new StringBuilder();
            // The id goes in unquoted, as a guid literal; a blank id yields an empty filter.
            if (!string.IsNullOrWhiteSpace(contactid)) AppendFilter(builder, "contactid eq " + contactid);
            return builder.ToString();
        }

        private static void AppendFilter(StringBuilder builder, string filter)
        {
            // Puts " and " only between conditions, never before the first one.
            if (builder.Length > 0) builder.Append(" and ");
            builder.Append(filter);
        }

        private static string Escape(string value)
        {
            // Doubles each single quote, which is how an OData string literal writes a quote.
            return value.Replace("'", "''");
        }
    }
}
