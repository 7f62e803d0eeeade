namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices.ComTypes;
}

namespace Scripting
{
    using RalriLia;

}
