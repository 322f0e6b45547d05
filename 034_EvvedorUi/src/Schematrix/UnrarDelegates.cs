/*
 * Event signatures in the usual sender-plus-arguments shape. Each is tied to its own
 * event-argument type, so subscribers receive that type's data without casting.
 */
namespace Schematrix
{
    public delegate void DataAvailableHandler(object sender, DataAvailableEventArgs e);

    public delegate void ExtractionProgressHandler(object sender, ExtractionProgressEventArgs e);

    public delegate void MissingVolumeHandler(object sender, MissingVolumeEventArgs e);

    public delegate void NewFileHandler(object sender, NewFileEventArgs e);

    public delegate void NewVolumeHandler(object sender, NewVolumeEventArgs e);

    public delegate void PasswordRequiredHandler(object sender, PasswordRequiredEventArgs e);
}
