' Defines a callback that reports how many messages were processed and how many were spam.
Option Explicit On 

Public Delegate Sub CallBack(ByVal intMessagesProcessed As Integer, ByVal intSpamFound As Integer)
