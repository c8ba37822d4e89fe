/*
 * Delegate types for listing ports and reading one port's string name-value pairs.
 */
using System.Collections.Generic;

using PSVCore.PsvWebApi;
using WinIoLibNet;

namespace PSVAgent4s
{
    public delegate IEnumerable<KeyValuePair<string, string>> EnumJobLogsPorts();
    public delegate IEnumerable<KeyValuePair<string, string>> VarVals(string port);
}
