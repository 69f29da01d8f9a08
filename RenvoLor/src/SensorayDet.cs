/*
 * Lists the DirectShow video input devices and returns the device paths of those whose name
 * exactly matches a fixed string for the requested board type, disposing every enumerated device
 * before returning.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DirectShowLib;

namespace RenvoLor
{
    //Class for automatic detection of sensoray video capture device 
    public class SensorayDet
    {
        public enum BoardType
        {
            S2253,
            S2263
        }
        public static List<String> GetDevices(BoardType type)
        {
            DsDevice[] SystemCamereas = DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice);
           
            List<String> DescList = new List<string>();
            try
            {
                // A type value that matches neither case leaves the list empty.
                switch (type)
                {
                    // Filter the list collection to obtain the desired device
                    case BoardType.S2253:
                        // The name comparison is exact and case-sensitive, so an empty result
                        // means no device carried this name.
                        List<DsDevice> SensorayDevList = SystemCamereas.ToList().FindAll(x => x.Name == "Sensoray 2253 Capture B");
                        foreach (var dev in SensorayDevList)
                            DescList.Add(dev.DevicePath);
                        break;
                    case BoardType.S2263:
                        List<DsDevice> SensorayDevList2 = SystemCamereas.ToList().FindAll(x => x.Name == "Sensoray Model 2263 Video");
                        foreach (var dev in SensorayDevList2)
                            DescList.Add(dev.DevicePath);
                     
                        break;
                }
            }
            finally
            {
                // This runs even if filtering throws, and it disposes matched devices too, so only
                // the copied path strings are returned.
                foreach (var item in SystemCamereas)
                {
                    item.Dispose();
                }
            }
            return DescList;
        }
    }
}
