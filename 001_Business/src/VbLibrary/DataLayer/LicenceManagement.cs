
namespace VbLibrary.DataLayer
{
}
