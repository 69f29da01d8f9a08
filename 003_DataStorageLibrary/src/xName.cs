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
    /// Imported by the project pages; its enumerations live in the program.
    /// </summary>
    public static class ClassifyingEnumerations
    {
    }
}
