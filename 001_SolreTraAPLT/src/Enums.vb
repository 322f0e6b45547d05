Option Explicit On
Option Infer Off
Imports SolreTra.Tools.Switchboard

Public Enum NeccessityType
  Required 'dodaci koji su definisani kao obavezni
  Recommended 'dodaci koji  nisu obavezni ali su potrebni na softveru
  Unnecessary 'dodaci koji na nekom uredjaju nece raditi iako su navedeni u icomaps.xml
  Unfeasible 'dodaci koji nemaju smisla obzirom da je drugi od njihove grupe obavezan, optional ili recommended
  [Optional] 'dodaci koji nisu obavezni
  Unknown
End Enum

''' <summary>
''' The first three members take 0, 1 and 2; the later values are explicit, so stored integers
''' must match these numbers.
''' </summary>
Public Enum OperationType
  TransferBootCodeToDevice
  TransferMainCodeToDevice
  TransferApplicationToDevice
  TransferRadioCodeToDevice = 6
  TransferToDeviceInBackground = 8
  TransferCheckoutFileToDevice = 9
  TransferRemotePackageToDevice = 10
  UploadApplication = 100
  ''' <summary>
  ''' Implicit values continue from 100, so this is 101 and UploadCheckoutFile is 102.
  ''' </summary>
  UploadPssFiles
  UploadCheckoutFile
End Enum
