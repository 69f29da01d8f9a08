namespace VideoLibrary
{
    /// <summary>Hands VideoModule the way to create ONVIF camera drivers; the program calls Register at start.</summary>
    public static class OnvifRegistration
    {
        public static void Register()
        {
            VideoModule.VM_OnvifFactory = (handle, address) => new VD_Onvif(handle, address);
        }
    }
}
