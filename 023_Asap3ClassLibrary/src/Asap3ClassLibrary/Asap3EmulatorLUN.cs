/*
 * Wraps a string identifier, set once by the constructor and afterwards only read through a
 * property.
 */
namespace Asap3ClassLibrary;

#region Using Directives

using TalvaLor;
using CalneZa;
using System.Collections.Concurrent;


#endregion

public class Asap3EmulatorLUN
{
    #region Constructors

/// <summary>
/// The argument is stored unchecked, so null or empty values pass through.
/// </summary>
public Asap3EmulatorLUN(string _id)
    {
        myId = _id;
    }
    #endregion

    #region ecm Properties

    public string Id => myId;
    #endregion

    #region Fields, Private

    private string myId;
    #endregion
}
