namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// Selects how sign-in credentials are turned into an identity; only ActiveDirectoryCredentials
    /// needs both a user name and a password to build a WindowsIdentity.
    /// </summary>
    public enum CredentialsAuthenticationMode
    {
        /// <summary>
        /// Keine Kerberos Authentifizierung, nur Login mit Passwort - Es wird kein WindowsIdentity mit erstellt.
        /// </summary>
        Credentials,

        /// <summary>
        /// Kerberos Authentifizierung - Diese wird direkt mit der erstellen WIndowsIdentity durchgeführt.
        /// </summary>
        ActiveDirectory,

        /// <summary>
        /// Kerberos Authentifizierung - Hier muss ein Benutzername und Passwort übergeben werden, mit diesen wird eine WindowsIdentity erstellt.
        /// </summary>
        ActiveDirectoryCredentials
    }
}
