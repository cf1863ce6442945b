// Stand-in for the ADOX COM interop (ADO Extensions for DDL, ProgId "ADOX.Catalog") with which
// 022's DbAccess creates a new Access speed database. The COM class exists only where ADO and an
// Access OLE DB provider are installed; there is no COM here, so Create raises the error Windows
// gives for an unregistered class and DbAccess.CreateDatabase reports it.
using System.Runtime.InteropServices;

namespace ADOX
{
    public class Catalog
    {
        public object Create(string ActiveConnection)
        {
            throw new COMException("Class not registered: ADOX.Catalog (no ADO or Access OLE DB provider here)", unchecked((int)0x80040154));
        }
    }
}
