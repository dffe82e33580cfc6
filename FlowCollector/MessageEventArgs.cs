/*
 * Carries one message string for an event, set by the constructor and read through GetMessage.
 */
using System;

public sealed class MessageEventArgs : EventArgs
{
    private string message;

    public MessageEventArgs(string message) => SetMessage(message);

    public string GetMessage() => message;

    private void SetMessage(string value) => message = value;
}
