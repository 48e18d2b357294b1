/*
 * Represents one country entry for the license wizard's country picker, holding an id, a name, an
 * abbreviation and a contact email. Each property setter stores the value and passes the
 * property's own name to FirePropertyChanged, so bound controls can refresh. UserInfoCs copies
 * Name, Abbreviation and Email from whichever entry is selected.
 */
using System;

namespace resourcesGui.WelvidexLicenseWizard
{
    public class CountryDataCs : DataContextBase
    {
        #region Members
        /// <summary>
        /// These fields are public, so writing them directly skips the change notification that the
        /// matching properties send.
        /// </summary>
        public int id;
        public string name                 = String.Empty;
        public string abbreviation         = String.Empty;
        public string email                = String.Empty;
        #endregion

        #region Properties
        public int Id
        {
            get { return id; }
            set
            {
                id = value;
                FirePropertyChanged("Id");
            }
        }

        public string Name
        {
            get { return name; }
            set
            {
                name = value;
                FirePropertyChanged("Name");
            }
        }

        public string Abbreviation
        {
            get { return abbreviation; }
            set
            {
                abbreviation = value;
                FirePropertyChanged("Abbreviation");
            }
        }

        public string Email
        {
            get { return email; }
            set
            {
                email = value;
                FirePropertyChanged("Email");
            }
        }
        #endregion
    }
}
