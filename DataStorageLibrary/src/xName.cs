namespace DataStorageLibrary
{
    /// <summary>
    /// Element names of the program's XML stores.
    /// </summary>
    public static class xName
    {
        public const string EmployeeMain = "Employees";
        public const string EmployeeSub = "EmployeeList";
        public const string EmployeeNode = "Employee";
        public const string ContactMain = "Contacts";
        public const string ContactSub = "ContactList";
        public const string ContactNode = "Contact";
        public const string OrgProjectMain = "Projects";
        public const string OrgProjectSub = "ProjectList";
        public const string OrgProjectNode = "Project";
    }

    /// <summary>
    /// File and element names of the program's location and dive stores, and of the colour of a
    /// live measurement.
    /// </summary>
    public static class DataFiles
    {
        public const string AxLocations_File = "Locations";
        public const string AxLocations_MainNode = "LocationList";
        public const string AxLocations_NodeName = "Location";
        public const string AxDives_MainNode = "Dive";
        public const string AxDives_SubNodes = "Revisions";
        public const string AxDives_NodeName = "Revision";

        public static class Elements_LiveMeasurements
        {
            public const string Color_Alpha = "A";
            public const string Color_Red = "R";
            public const string Color_Green = "G";
            public const string Color_Blue = "B";
        }
    }

    /// <summary>
    /// Imported by the project pages; its enumerations live in the program.
    /// </summary>
    public static class ClassifyingEnumerations
    {
    }
}
