namespace BRAROZO.Solnevio.Data
{
    /// <summary>
    /// The fields of a scanned card that a FieldMapping can send.
    /// </summary>
    public enum CIFieldsID
    {
        FirstName,
        LastName,
        JobTitle,
        Address,
        City,
        ZipCode,
        State,
        Country,
        Phone,
        SecondPhone,
        Fax,
        Mobile,
        Email,
        Website,
        Skype,
        Company,
        Notes,
        PicturePath
    }
}
