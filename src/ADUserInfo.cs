using System;

/// <summary>
/// A user found in the directory.
/// </summary>
[Serializable]
public class ADUserInfo
{
    public string Uid;
    public string Username;
    public string DisplayName;
    public string Department;
    public string Tel;
    public string Email;
    public string Staffcode;
}
