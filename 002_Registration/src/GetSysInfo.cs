/*
 * Reads hardware identifiers through WMI queries: the processor ID, the MAC address of the first
 * IP-enabled network adapter, a logical drive's volume serial number and the baseboard serial
 * number. Each method returns its value as a string.
 */
using System;
using System.Management;


namespace Registration
{
    public class GetSysInfo
    {
        public GetSysInfo()
        {
        }

        //Get Processor ID
        public static string GetProcessorId()
        {
            string strProcessorId = string.Empty;
            SelectQuery query = new SelectQuery("Win32_processor");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(query);
            // When several processors are reported, each one overwrites the last, so the final one
            // wins. With none, the result is an empty string.
            foreach (ManagementObject information in searcher.Get())
            {
                // ToString throws NullReferenceException if WMI reports no processorId for an
                // entry.
                strProcessorId = information["processorId"].ToString();
            }
            return strProcessorId;
        }

        //Get MAC Address
        public static string GetMACAddress()
        {
            //create out management class object using the 
            //Win32_NetworkAdapterConfiguration class to get the attributes
            //of the network adapter

            ManagementClass mc = new
            ManagementClass("Win32_NetworkAdapterConfiguration");

            //create our ManagementObjectCollection to get the attributes with

            ManagementObjectCollection moc = mc.GetInstances();

            String MACAddress = String.Empty;

            //loop through all the objects we find

            foreach (ManagementObject mo in moc)
            {
                // Once a MAC has been found, later adapters are skipped.
                if (MACAddress.Equals(String.Empty))
                {
                    if (Convert.ToBoolean(mo["IPEnabled"]))
                        MACAddress = mo["MacAddress"].ToString();

                    // Only adapters examined while still searching are disposed here.
                    mo.Dispose();
                }

                // Strips separators, so "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E". Running it on
                // every pass leaves the result unchanged.
                MACAddress = MACAddress.Replace(":", String.Empty);
            }

            // Empty when no adapter has IPEnabled set.
            return MACAddress;
        }

        //GetVolumeSerial
        public static string GetVolumeSerial(string strDriveLetter = "C")
        {
            // With the default argument, the WMI path is win32_logicaldisk.deviceid="C:".
            ManagementObject disk = new ManagementObject(String.Format("win32_logicaldisk.deviceid=\"{0}:\"", strDriveLetter));

            // Binds the object to WMI; this throws if no such drive exists.
            disk.Get();

            return disk["VolumeSerialNumber"].ToString();
        }

        //GetMotherBoardID
        public static string GetMotherBoardID()
        {
            string strMotherBoardID = string.Empty;
            SelectQuery query = new SelectQuery("Win32_BaseBoard");
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(query);
            // The last baseboard returned supplies the serial number.
            foreach (ManagementObject information in searcher.Get())
            {
                strMotherBoardID = information["SerialNumber"].ToString();
            }
            return strMotherBoardID;
        }
    }
}
