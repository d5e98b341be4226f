namespace VelroTo.VX
{
    /// <summary>An entry of the studio address book ("studio.book").</summary>
    public class AddressBookEntry
    {
        public AddressBookEntry(int id, string name, string number)
        {
            Id = id;
            Name = name;
            Number = number;
        }

        public int Id { get; set; }
        public string Name { get; set; }
        public string Number { get; set; }
        public AddressBookEntryType Level { get; set; }
    }
}
