using MagicLocalLibrary;

namespace VbLibrary.DataLayer
{
}
