/*
 * Declares ReservedGeometry, a class with no members.
 */
namespace BeamExport
{
    class ReservedGeometry
    {
    }
}
