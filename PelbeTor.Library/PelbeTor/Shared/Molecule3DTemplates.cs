using System.Web.Script.Serialization;

namespace PelbeTor.Shared;

/// <summary>Immutable atom with element, 3D coordinates, formal charge and isotope.</summary>
public sealed class Molecule3DAtom
{
    public readonly string Element;
    public readonly double X, Y, Z;
    public readonly int Charge;
    public readonly int Isotope;

    public Molecule3DAtom(string element, double x, double y, double z, int charge, int isotope)
    {
        Element = element; X = x; Y = y; Z = z; Charge = charge; Isotope = isotope;
    }
}

/// <summary>An immutable bond between two atom indices with its bond order.</summary>
public sealed class Molecule3DBond
{
    /// <summary>
    /// A and B are atom indices; Order is a double so fractional bond orders can be stored.
    /// </summary>
    public readonly int A, B;
    public readonly double Order;

    public Molecule3DBond(int a, int b, double order)
    {
        A = a; B = b; Order = order;
    }
}
