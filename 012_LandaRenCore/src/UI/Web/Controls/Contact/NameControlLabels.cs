/*
 * Holds the caption strings that StructuredPersonalName writes into its header row above the
 * prefix, first, middle, last and suffix inputs. Each caption starts as a short English word until
 * a page replaces it through the ControlLabels property.
 */
using System.Web;

namespace LandaRen.Core.UI.Web.Controls.Contact
{
  public class NameControlLabels
  {
    #region [ Private Data Members ]

    string m_strFirstName = "First";
    string m_strLastName = "Last";
    string m_strMiddleName = "Middle";
    string m_strPrefix = "Prefix";
    string m_strSuffix = "Suffix";

    #endregion

    #region [ Properties ]Default

    public string FirstName
    {
      get { return m_strFirstName; }
      set { m_strFirstName = value; }
    }

    public string LastName
    {
      get { return m_strLastName; }
      set { m_strLastName = value; }
    }

    public string MiddleName
    {
      get { return m_strMiddleName; }
      set { m_strMiddleName = value; }
    }

    public string Prefix
    {
      get { return m_strPrefix; }
      set { m_strPrefix = value; }
    }
    public string Suffix
    {
      get { return m_strSuffix; }
      set { m_strSuffix = value; }
    }

    #endregion
  }
}
