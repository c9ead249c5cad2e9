' Mono's WinForms serves only the thread that first creates a control, so every test runs on one
' STA thread.
<Assembly: Apartment(System.Threading.ApartmentState.STA)>
