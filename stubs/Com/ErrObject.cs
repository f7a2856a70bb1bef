// Stand-in for the VB runtime's Err object (VBA.ErrObject), which the error manager's signatures name.
// There is no VB6 runtime here; no member of it is called.
namespace VBA
{
    public interface ErrObject
    {
    }
}
