' Windows Forms need a single-threaded apartment in every test.
<Assembly: Apartment(System.Threading.ApartmentState.STA)>
